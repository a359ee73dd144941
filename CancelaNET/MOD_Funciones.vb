' Supports the main menu: it opens a form as a dialog only once per project, points the shared
' global CONFIG at another project, and finds a document by UUID across the eCFDModules to show
' its report or preview, its XML or its acuse cancelado XML. Every search tries the caller's
' module first, then by default the rest in a fixed order, normally skips a module when
' GetSatelliteAlert returns an object, and stops at the first result. VerFormato switches CONFIG
' per module and restores it afterwards. GetXml and GetAcuseCancelado pass per-project connection
' strings instead, and VerXml and VerAcuseCancelado display their results.
Imports System.Xml
Imports System.Threading

Imports LORVAVEX.MINETRA.Satelites.Facturak.Entity
Imports LORVAVEX.MINETRA.Satelites.Facturak.Business
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.Dataservices.Wcf
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.WinForms.eBook

Public Module MOD_Funciones

#Region " Funciones para menu principal "

    ' eCFDModules is LORVAVEX.MINETRA.Satelites.Facturak.MOD_Funciones.eCFDModules (one enum for 004, 007 and Facturak).

    Public Sub ExecuteUniqueForm(frm As Form)
        Try
            ' The mutex name joins the current ProjectCode, the process name and the form's Name,
            ' so the check is per project and per form. With ProjectCode "12", process "App" and
            ' form "frmA" the name is "12:App:frmA", and a request for frmA under project 13 is
            ' not blocked.
            Dim p As Process = Process.GetCurrentProcess
            Dim formName As String = String.Format("{0}:{1}:{2}", LORVAVEX.PROCNASA.GLOBAL.CONFIG.ProjectCode, p.ProcessName, frm.Name)
            Dim creadoNuevo As Boolean = True

            ' Creating a named mutex reports through creadoNuevo whether the name already existed.
            ' It exists while an earlier call still has its dialog open, because the Using block
            ' keeps the mutex alive until ShowDialog returns and then disposes it.
            Using mutext As New Mutex(True, formName, creadoNuevo)
                If creadoNuevo Then
                    frm.ShowDialog()
                Else
                    ' When the name is already registered, the call only shows an informational
                    ' message and the form passed in is not shown.
                    MessageBox.Show(String.Format("El formulario <{0}> - ""{1}"" ya se encuentra en ejecución.", frm.Name, frm.Text), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End Using
        Catch ex As Exception
            ' Any exception, including one raised while the dialog is open, is reported in a
            ' message box instead of reaching the caller.
            MessageBox.Show(String.Format("ExecuteUniqueForm: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub


    ''' <summary>
    ''' Points the shared global CONFIG at the project with the given Id and returns True only when
    ''' the project was found and every setting was written. An Id of zero or less returns False
    ''' without touching CONFIG. Any exception is swallowed and also yields False, so callers must
    ''' check the result; VerFormato throws when it gets False.
    ''' </summary>
    Public Function ChangeConfig99Connection(ProjectId As Integer) As Boolean
        Dim success As Boolean = False
        Try
            If ProjectId > 0 Then
                Dim businessLicensing As New CLS_LicenseServiceProxy
                businessLicensing.LicenseServiceActive()

                ' Obtener la información del negocio con los nombres de los servidores y bases de datos
                Dim ProjectInfo As CLS_ProjectInfo = New CLS_Project().GetProjectFromSys(ProjectId)
                ' The project is read locally first and is requested from the licensing proxy only
                ' when the local lookup returns Nothing.
                If ProjectInfo Is Nothing Then
                    ProjectInfo = businessLicensing.GetProject(ProjectId)
                End If

                Dim serialLicense As String = String.Empty
                ' A project object with an Id of 0 or less counts as not found and leaves success
                ' False.
                If ProjectInfo IsNot Nothing AndAlso ProjectInfo.Id > 0 Then

                    With LORVAVEX.PROCNASA.GLOBAL.CONFIG
                        .DbSystem = ProjectInfo.EbookDatabase
                        .DbEstuder = ProjectInfo.EstuderDatabase
                        .DbPass = ProjectInfo.PasswordDatabase
                        .ProjectName = ProjectInfo.ConfigurationName
                        .LicenseSerial = ProjectInfo.LicenseSerial
                        .LicenseObjectId = ProjectInfo.LicenseObjectId
                        ' ProjectCode is stored as the text of the Id. VerFormato, GetXml and
                        ' GetAcuseCancelado read it back with CInt and use it as the project to
                        ' fall back on.
                        .ProjectCode = CStr(ProjectInfo.Id)

                        ' Each connection string is built from one database's server, user,
                        ' password and database name, as described by the project.
                        .SystemConnectionString = LORVAVEX.PROCNASA.DataAccess.SqlHelper.BuildSQLConnectionString(ProjectInfo.EbookServer, ProjectInfo.EbookUser, ProjectInfo.EbookPassword, ProjectInfo.EbookDatabase)
                        .EstuderConnectionString = LORVAVEX.PROCNASA.DataAccess.SqlHelper.BuildSQLConnectionString(ProjectInfo.EstuderServer, ProjectInfo.EstuderUser, ProjectInfo.EstuderPassword, ProjectInfo.EstuderDatabase)
                        .PassConnectionString = LORVAVEX.PROCNASA.DataAccess.SqlHelper.BuildSQLConnectionString(ProjectInfo.PasswordServer, ProjectInfo.PasswordUser, ProjectInfo.PasswordPassword, ProjectInfo.PasswordDatabase)

                        ' The CONN_STRING_* settings are kept in step with the new ones: SIST
                        ' takes the Estuder string, PASS takes the password string and BOOK takes
                        ' the System string, so code reading either set sees the same project.
                        .CONN_STRING_SIST = .EstuderConnectionString
                        .CONN_STRING_PASS = .PassConnectionString
                        .CONN_STRING_BOOK = .SystemConnectionString
                    End With
                    success = True
                End If
            End If
        Catch ex As Exception
        End Try

        Return success
    End Function

    ''' <summary>
    ''' Shows the format of the document with the given UUID by searching the modules in order until
    ''' one can display it, and returns True on success. Per-module failures are collected and shown
    ''' together at the end. A blank UUID or a non-numeric ProjectCode goes to the outer handler,
    ''' which shows a message and returns False.
    ''' </summary>
    Public Function VerFormato(ByVal ProjectsIds As Dictionary(Of eCFDModules, Integer), UUID As String, BookId As Integer, CfdModule As eCFDModules, Optional FindOnAllModules As Boolean = True) As Boolean
        Try
            If String.IsNullOrWhiteSpace(UUID) Then
                Throw New Exception("No se recibió el UUID del comprobante")
            End If

            ' The caller's module goes first. With FindOnAllModules the other modules follow in a
            ' fixed order without repeats, so CfdModule = ValidaNet gives ValidaNet, Guardata,
            ' AuditaNet, Facturak. With FindOnAllModules False, only CfdModule is searched.
            Dim CfdModules As New List(Of eCFDModules)
            CfdModules.Add(CfdModule)
            If FindOnAllModules Then
                If Not CfdModules.Contains(eCFDModules.Guardata) Then CfdModules.Add(eCFDModules.Guardata)
                If Not CfdModules.Contains(eCFDModules.AuditaNet) Then CfdModules.Add(eCFDModules.AuditaNet)
                If Not CfdModules.Contains(eCFDModules.ValidaNet) Then CfdModules.Add(eCFDModules.ValidaNet)
                If Not CfdModules.Contains(eCFDModules.Facturak) Then CfdModules.Add(eCFDModules.Facturak)
            End If

            ' The current project is captured before any switching. It is the fallback for modules
            ' missing from ProjectsIds and the project restored after the loop.
            Dim ProjectCode As Integer = CInt(LORVAVEX.PROCNASA.GLOBAL.CONFIG.ProjectCode)
            Dim success As Boolean = False
            Dim errores As String = String.Empty
            For Each CurrentModule As eCFDModules In CfdModules
                ' Each module has its own Try, so a failure there is recorded and the search moves
                ' on to the next module.
                Try
                    Select Case CurrentModule
                        Case eCFDModules.Guardata
                            ' This switches the global CONFIG. After the loop, CONFIG is set back
                            ' to the caller's original project.
                            If Not ChangeConfig99Connection(If(ProjectsIds IsNot Nothing AndAlso ProjectsIds.ContainsKey(eCFDModules.Guardata), ProjectsIds(eCFDModules.Guardata), ProjectCode)) Then Throw New Exception("No fue posible cambiar la conexión del proyecto.")
                            ' The module is used only when GetSatelliteAlert returns Nothing
                            ' against the switched SystemConnectionString. Any returned alert
                            ' makes this module fall through without a result.
                            If LORVAVEX.MINETRA.Satelites.Facturak.MOD_Funciones.GetSatelliteAlert(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, "Guardata") Is Nothing Then
                                Dim oEntidadInfo As CLS_gMaestraInfo = New Business.CLS_gMaestraBAL().GetEntityObjectsByUUID(UUID)
                                ' A record whose stored XML is blank counts as not found here, and
                                ' the search continues.
                                If oEntidadInfo IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(oEntidadInfo.XML) Then
                                    Dim BAL As CLS_ReportBAL = New CLS_ReportBAL()
                                    Dim oReportInfo As CLS_ReportInfo

                                    ' Only an Origen that equals "Recibos de Nómina" after
                                    ' trimming selects the GetRecibos report; any other origin
                                    ' gets GetComprobantes.
                                    If String.Equals(oEntidadInfo.Origen.Trim(), "Recibos de Nómina".Trim()) Then
                                        oReportInfo = BAL.GetReport("GetRecibos")
                                    Else
                                        oReportInfo = BAL.GetReport("GetComprobantes")
                                    End If

                                    Dim parametros As New ArrayList
                                    Dim id As String = String.Empty
                                    If String.IsNullOrEmpty(id) Then
                                        id = oEntidadInfo.ID.ToString()
                                    Else
                                        id = String.Format("{0},{1}", id, oEntidadInfo.ID)
                                    End If
                                    ' The report receives one parameter, which is the record's ID
                                    ' as text.
                                    parametros.Add(id)

                                    Dim client As New CLS_Report
                                    client.PerformReport(oReportInfo.Id, parametros, 0)
                                    success = True
                                    ' Exit For stops the search at the first module that produced
                                    ' output, so later modules never switch CONFIG.
                                    Exit For
                                End If
                            End If

                        Case eCFDModules.AuditaNet
                            If Not ChangeConfig99Connection(If(ProjectsIds IsNot Nothing AndAlso ProjectsIds.ContainsKey(eCFDModules.AuditaNet), ProjectsIds(eCFDModules.AuditaNet), ProjectCode)) Then Throw New Exception("No fue posible cambiar la conexión del proyecto.")
                            ' Unlike the other modules, this one also runs when the gMaestraSAT
                            ' book exists, even if GetSatelliteAlert returns an alert.
                            If New CLS_Book().ChkifBookExists("gMaestraSAT") OrElse LORVAVEX.MINETRA.Satelites.Facturak.MOD_Funciones.GetSatelliteAlert(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, "AuditaNet") Is Nothing Then
                                Dim bal As New LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer.CLS_gMaestraSAT_BAL
                                ' The data layer is assigned explicitly before the lookup, and the
                                ' lookup receives the switched SystemConnectionString directly.
                                bal.gMaestraDAL = New LORVAVEX.MINETRA.Satelites.AuditaNET.Core.DataLayer.CLS_gMaestraSAT_DAL
                                Dim objInfo As LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo = bal.GetEntityObjectByUUID(UUID, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                                If objInfo IsNot Nothing Then
                                    Dim reportBal As CLS_ReportBAL = New CLS_ReportBAL()
                                    Dim oReportInfo As CLS_ReportInfo
                                    If String.Equals(objInfo.Origen.Trim(), "Recibos de Nómina".Trim()) Then
                                        oReportInfo = reportBal.GetReport("GetRecibosSAT")
                                    Else
                                        oReportInfo = reportBal.GetReport("GetComprobantesSAT")
                                    End If

                                    ' A missing report definition leaves success False and lets
                                    ' the search continue with the next module.
                                    If oReportInfo IsNot Nothing Then
                                        Dim parametros As New ArrayList

                                        Dim id As String = String.Empty
                                        If String.IsNullOrEmpty(id) Then
                                            id = objInfo.ID.ToString()
                                        Else
                                            id = String.Format("{0},{1}", id, objInfo.ID)
                                        End If
                                        parametros.Add(id)

                                        Dim client As New CLS_Report
                                        client.PerformReport(oReportInfo.Id, parametros, 0)
                                        success = True
                                        Exit For
                                    End If
                                End If
                            End If

                        Case eCFDModules.ValidaNet
                            If Not ChangeConfig99Connection(If(ProjectsIds IsNot Nothing AndAlso ProjectsIds.ContainsKey(eCFDModules.ValidaNet), ProjectsIds(eCFDModules.ValidaNet), ProjectCode)) Then Throw New Exception("No fue posible cambiar la conexión del proyecto.")
                            If LORVAVEX.MINETRA.Satelites.Facturak.MOD_Funciones.GetSatelliteAlert(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, "ValidaNet") Is Nothing Then
                                Dim bal As New CLS_ComprobanteBAL
                                Dim CfdiInfo As CLS_ComprobanteInfo = Nothing
                                ' Received documents are looked up in the book named
                                ' eFact_ReceivedCFD, and the BookId argument is not used here.
                                ' When that book yields an Id of 0 or less, CfdiInfo stays Nothing
                                ' and the module produces nothing.
                                Dim BookId2 As Integer = New CLS_Book().GetBookId("eFact_ReceivedCFD")
                                If BookId2 > 0 Then
                                    Dim bal2 As New CLS_ReceivedComprobanteBAL
                                    CfdiInfo = bal.GetComprobante2(UUID, BookId2)
                                End If

                                If CfdiInfo IsNot Nothing Then
                                    If CfdiInfo Is Nothing Then
                                        Continue For
                                    End If
                                    ' FolioSeries on the loaded object is overwritten with
                                    ' "Recibidas" before the preview is chosen.
                                    CfdiInfo.FolioSeries = "Recibidas"
                                    ' The preview is chosen as follows: Version "CBB" uses the CBB
                                    ' preview. Otherwise a blank PDFFile attachment name opens the
                                    ' selector, and a non-blank name shows the stored PDF.
                                    If CfdiInfo.Version = "CBB" Then
                                        LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.CLS_FacturaPreview.ShowPreviewCBB(CfdiInfo)
                                    Else
                                        If String.IsNullOrWhiteSpace(New CLS_FileFieldAttachmentBAL().GetFileName(CfdiInfo.OperationBookId, "E", CfdiInfo.OperationId, "PDFFile").Trim()) Then
                                            LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.CLS_FacturaPreview.ShowPreviewSelector(CfdiInfo, 0)
                                        Else
                                            LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.CLS_FacturaPreview.ShowPreviewPDF(CfdiInfo, False)
                                        End If
                                    End If
                                    success = True
                                    Exit For
                                End If
                            End If

                        Case eCFDModules.Facturak
                            If Not ChangeConfig99Connection(If(ProjectsIds IsNot Nothing AndAlso ProjectsIds.ContainsKey(eCFDModules.Facturak), ProjectsIds(eCFDModules.Facturak), ProjectCode)) Then Throw New Exception("No fue posible cambiar la conexión del proyecto.")
                            If LORVAVEX.MINETRA.Satelites.Facturak.MOD_Funciones.GetSatelliteAlert(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, "Facturak") Is Nothing Then
                                Dim bal As New CLS_ComprobanteBAL
                                Dim CfdiInfo As CLS_ComprobanteInfo = Nothing
                                ' A positive BookId narrows the lookup to that book. Zero or a
                                ' negative value searches by UUID alone.
                                If BookId > 0 Then
                                    CfdiInfo = bal.GetComprobante2(UUID, BookId)
                                Else
                                    CfdiInfo = bal.GetComprobanteByUUID(UUID)
                                End If

                                If CfdiInfo IsNot Nothing Then
                                    ' The preview is chosen the same way as for received
                                    ' documents, but FolioSeries is left unchanged.
                                    If CfdiInfo.Version = "CBB" Then
                                        LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.CLS_FacturaPreview.ShowPreviewCBB(CfdiInfo)
                                    Else
                                        If String.IsNullOrWhiteSpace(New CLS_FileFieldAttachmentBAL().GetFileName(CfdiInfo.OperationBookId, "E", CfdiInfo.OperationId, "PDFFile").Trim()) Then
                                            LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.CLS_FacturaPreview.ShowPreviewSelector(CfdiInfo, 0)
                                        Else
                                            LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.CLS_FacturaPreview.ShowPreviewPDF(CfdiInfo, False)
                                        End If
                                    End If
                                    success = True
                                    Exit For
                                End If
                            End If
                    End Select

                Catch ex As Exception
                    ' The error is written to the console and appended to errores on a new line,
                    ' prefixed with the module, as in "Facturak: message".
                    Console.WriteLine($"{CurrentModule}: {ex.Message}")
                    errores &= $"{vbCrLf}{CurrentModule}: {ex.Message}"
                End Try
            Next
            ' This runs after every search, whether or not it succeeded, so CONFIG is back on the
            ' starting project before any message appears. Its return value is ignored.
            ChangeConfig99Connection(ProjectCode)

            ' Collected errors take priority and are shown even when a later module succeeded, in
            ' which case the function still returns True. The generic message appears only when no
            ' module failed and none produced output.
            If Not String.IsNullOrWhiteSpace(errores) Then
                MessageBox.Show(errores, "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ElseIf Not success Then
                MessageBox.Show("No fue posible abrir el formato para visualizar el comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

            Return success
        Catch ex As Exception
            MessageBox.Show(String.Format("VerFormato: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the XML of the document with the given UUID from the first module that yields
    ''' non-blank text, searching in the same order as VerFormato. It does not write to the global
    ''' CONFIG; each module gets a connection string for its project and hands it to its BAL. An
    ''' exception from any module reaches the caller and ends the search.
    ''' </summary>
    Public Function GetXml(ByVal ProjectsIds As Dictionary(Of eCFDModules, Integer), UUID As String, BookId As Integer, CfdModule As eCFDModules, Optional FindOnAllModules As Boolean = True) As String
        If String.IsNullOrWhiteSpace(UUID) Then
            Throw New Exception("No se recibió el UUID del comprobante.")
        End If

        Dim CfdModules As New List(Of eCFDModules)
        CfdModules.Add(CfdModule)
        If FindOnAllModules Then
            If Not CfdModules.Contains(eCFDModules.Guardata) Then CfdModules.Add(eCFDModules.Guardata)
            If Not CfdModules.Contains(eCFDModules.AuditaNet) Then CfdModules.Add(eCFDModules.AuditaNet)
            If Not CfdModules.Contains(eCFDModules.ValidaNet) Then CfdModules.Add(eCFDModules.ValidaNet)
            If Not CfdModules.Contains(eCFDModules.Facturak) Then CfdModules.Add(eCFDModules.Facturak)
        End If

        ' Here ProjectCode only serves as the fallback project for modules missing from
        ' ProjectsIds; nothing is switched, so nothing needs restoring.
        Dim ProjectCode As Integer = CInt(LORVAVEX.PROCNASA.GLOBAL.CONFIG.ProjectCode)
        Dim xmlContent As String = String.Empty
        For Each CurrentModule As eCFDModules In CfdModules
            Select Case CurrentModule
                Case eCFDModules.Guardata
                    ' The project comes from ProjectsIds when it has an entry for this module,
                    ' otherwise from the current ProjectCode. For example, ProjectsIds holding
                    ' only Guardata → 5 searches Guardata in project 5 and every other module in
                    ' the current project.
                    Dim cadena As String = LORVAVEX.MINETRA.Satelites.Facturak.MOD_Funciones.GetProjectConnectionString(If(ProjectsIds IsNot Nothing AndAlso ProjectsIds.ContainsKey(eCFDModules.Guardata), ProjectsIds(eCFDModules.Guardata), ProjectCode))
                    If LORVAVEX.MINETRA.Satelites.Facturak.MOD_Funciones.GetSatelliteAlert(cadena, "Guardata") Is Nothing Then
                        xmlContent = (New LORVAVEX.MINETRA.Satelites.Facturak.Business.CLS_gMaestraBAL With {.ConnectionString = cadena}).GetXML(UUID)
                    End If

                Case eCFDModules.AuditaNet
                    Dim cadena As String = LORVAVEX.MINETRA.Satelites.Facturak.MOD_Funciones.GetProjectConnectionString(If(ProjectsIds IsNot Nothing AndAlso ProjectsIds.ContainsKey(eCFDModules.AuditaNet), ProjectsIds(eCFDModules.AuditaNet), ProjectCode))
                    ' As in VerFormato, the gMaestraSAT book check lets this module run even when
                    ' an alert is returned.
                    If New CLS_Book().ChkifBookExists("gMaestraSAT") OrElse LORVAVEX.MINETRA.Satelites.Facturak.MOD_Funciones.GetSatelliteAlert(cadena, "AuditaNet") Is Nothing Then
                        Dim bal As New LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer.CLS_gMaestraSAT_BAL
                        bal.gMaestraDAL.ConnectionString = cadena
                        xmlContent = bal.GetXML(UUID)
                    End If

                Case eCFDModules.ValidaNet
                    Dim cadena As String = LORVAVEX.MINETRA.Satelites.Facturak.MOD_Funciones.GetProjectConnectionString(If(ProjectsIds IsNot Nothing AndAlso ProjectsIds.ContainsKey(eCFDModules.ValidaNet), ProjectsIds(eCFDModules.ValidaNet), ProjectCode))
                    If LORVAVEX.MINETRA.Satelites.Facturak.MOD_Funciones.GetSatelliteAlert(cadena, "ValidaNet") Is Nothing Then
                        Dim bal As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_ReceivedComprobanteBAL With {.ConnectionString = cadena}
                        xmlContent = bal.GetXml(UUID)
                    End If

                Case eCFDModules.Facturak
                    Dim cadena As String = LORVAVEX.MINETRA.Satelites.Facturak.MOD_Funciones.GetProjectConnectionString(If(ProjectsIds IsNot Nothing AndAlso ProjectsIds.ContainsKey(eCFDModules.Facturak), ProjectsIds(eCFDModules.Facturak), ProjectCode))
                    If LORVAVEX.MINETRA.Satelites.Facturak.MOD_Funciones.GetSatelliteAlert(cadena, "Facturak") Is Nothing Then
                        Dim bal As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_ComprobanteBAL With {.ConnectionString = cadena}
                        ' Only this module receives BookId; the others look up by UUID alone.
                        xmlContent = bal.GetXml(UUID, BookId)
                    End If
            End Select

            ' Each module that runs overwrites xmlContent, so this check after each module ends
            ' the loop on the first non-blank result.
            If Not String.IsNullOrWhiteSpace(xmlContent) Then
                Exit For
            End If
        Next

        ' Whitespace-only text also counts as not found, whether one module or all of them were
        ' searched.
        If String.IsNullOrWhiteSpace(xmlContent) Then
            Throw New Exception("No se encontró el Xml.")
        End If

        Return xmlContent
    End Function

    ''' <summary>
    ''' Shows the XML from GetXml in a modal viewer form centred on its parent. It returns True once
    ''' the viewer closes and never returns False. Any failure, including a document that is not
    ''' found, is rethrown as a new exception whose message starts with "VerXml:", without the
    ''' original attached as the inner exception.
    ''' </summary>
    Public Function VerXml(ByVal ProjectsIds As Dictionary(Of eCFDModules, Integer), UUID As String, BookId As Integer, CfdModule As eCFDModules, Optional FindOnAllModules As Boolean = True) As Boolean
        Try
            Dim xmlContent As String = MOD_Funciones.GetXml(ProjectsIds, UUID, BookId, CfdModule, FindOnAllModules)
            ' The viewer receives a new CLS_ComprobanteInfo whose only property set is CFDXML.
            Dim oViewer As Form = New LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.xFEC750010(New CLS_ComprobanteInfo() With {.CFDXML = xmlContent})
            oViewer.StartPosition = FormStartPosition.CenterParent
            oViewer.ShowDialog()
            Return True
        Catch ex As Exception
            Throw New Exception($"VerXml: {ex.Message}")
        End Try
    End Function


    ''' <summary>
    ''' Returns the XML from the modules' GetAcuseCancelado or GetXmlAcuseCancelado methods for the
    ''' UUID. It searches, stops and throws exactly like GetXml. Here the AuditaNet module runs only
    ''' when GetSatelliteAlert returns Nothing, because it has no gMaestraSAT book check.
    ''' </summary>
    Public Function GetAcuseCancelado(ByVal ProjectsIds As Dictionary(Of eCFDModules, Integer), UUID As String, BookId As Integer, CfdModule As eCFDModules, Optional FindOnAllModules As Boolean = True) As String
        If String.IsNullOrWhiteSpace(UUID) Then
            Throw New Exception("No se recibió el UUID del comprobante.")
        End If

        Dim CfdModules As New List(Of eCFDModules)
        CfdModules.Add(CfdModule)
        If FindOnAllModules Then
            If Not CfdModules.Contains(eCFDModules.Guardata) Then CfdModules.Add(eCFDModules.Guardata)
            If Not CfdModules.Contains(eCFDModules.AuditaNet) Then CfdModules.Add(eCFDModules.AuditaNet)
            If Not CfdModules.Contains(eCFDModules.ValidaNet) Then CfdModules.Add(eCFDModules.ValidaNet)
            If Not CfdModules.Contains(eCFDModules.Facturak) Then CfdModules.Add(eCFDModules.Facturak)
        End If

        Dim ProjectCode As Integer = CInt(LORVAVEX.PROCNASA.GLOBAL.CONFIG.ProjectCode)
        Dim xmlContent As String = String.Empty
        For Each CurrentModule As eCFDModules In CfdModules
            Select Case CurrentModule
                Case eCFDModules.Guardata
                    Dim cadena As String = LORVAVEX.MINETRA.Satelites.Facturak.MOD_Funciones.GetProjectConnectionString(If(ProjectsIds IsNot Nothing AndAlso ProjectsIds.ContainsKey(eCFDModules.Guardata), ProjectsIds(eCFDModules.Guardata), ProjectCode))
                    If LORVAVEX.MINETRA.Satelites.Facturak.MOD_Funciones.GetSatelliteAlert(cadena, "Guardata") Is Nothing Then
                        xmlContent = (New LORVAVEX.MINETRA.Satelites.Facturak.Business.CLS_gMaestraBAL With {.ConnectionString = cadena}).GetAcuseCancelado(UUID)
                    End If

                Case eCFDModules.AuditaNet
                    Dim cadena As String = LORVAVEX.MINETRA.Satelites.Facturak.MOD_Funciones.GetProjectConnectionString(If(ProjectsIds IsNot Nothing AndAlso ProjectsIds.ContainsKey(eCFDModules.AuditaNet), ProjectsIds(eCFDModules.AuditaNet), ProjectCode))
                    If LORVAVEX.MINETRA.Satelites.Facturak.MOD_Funciones.GetSatelliteAlert(cadena, "AuditaNet") Is Nothing Then
                        Dim bal As New LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer.CLS_gMaestraSAT_BAL
                        bal.gMaestraDAL.ConnectionString = cadena
                        xmlContent = bal.GetAcuseCancelado(UUID)
                    End If

                Case eCFDModules.ValidaNet
                    Dim cadena As String = LORVAVEX.MINETRA.Satelites.Facturak.MOD_Funciones.GetProjectConnectionString(If(ProjectsIds IsNot Nothing AndAlso ProjectsIds.ContainsKey(eCFDModules.ValidaNet), ProjectsIds(eCFDModules.ValidaNet), ProjectCode))
                    If LORVAVEX.MINETRA.Satelites.Facturak.MOD_Funciones.GetSatelliteAlert(cadena, "ValidaNet") Is Nothing Then
                        Dim bal As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_ReceivedComprobanteBAL With {.ConnectionString = cadena}
                        xmlContent = bal.GetXmlAcuseCancelado(UUID)
                    End If

                Case eCFDModules.Facturak
                    Dim cadena As String = LORVAVEX.MINETRA.Satelites.Facturak.MOD_Funciones.GetProjectConnectionString(If(ProjectsIds IsNot Nothing AndAlso ProjectsIds.ContainsKey(eCFDModules.Facturak), ProjectsIds(eCFDModules.Facturak), ProjectCode))
                    If LORVAVEX.MINETRA.Satelites.Facturak.MOD_Funciones.GetSatelliteAlert(cadena, "Facturak") Is Nothing Then
                        Dim bal As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_ComprobanteBAL With {.ConnectionString = cadena}
                        ' As in GetXml, only this module receives BookId.
                        xmlContent = bal.GetXmlAcuseCancelado(UUID, BookId)
                    End If
            End Select

            If Not String.IsNullOrWhiteSpace(xmlContent) Then
                Exit For
            End If
        Next

        If String.IsNullOrWhiteSpace(xmlContent) Then
            Throw New Exception("No se encontró el Xml.")
        End If

        Return xmlContent
    End Function

    ''' <summary>
    ''' Works like VerXml, but shows the result of GetAcuseCancelado and prefixes rethrown messages
    ''' with "VerAcuseCancelado:".
    ''' </summary>
    Public Function VerAcuseCancelado(ByVal ProjectsIds As Dictionary(Of eCFDModules, Integer), UUID As String, BookId As Integer, CfdModule As eCFDModules, Optional FindOnAllModules As Boolean = True) As Boolean
        Try
            Dim xmlContent As String = MOD_Funciones.GetAcuseCancelado(ProjectsIds, UUID, BookId, CfdModule, FindOnAllModules)
            Dim oViewer As Form = New LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.xFEC750010(New CLS_ComprobanteInfo() With {.CFDXML = xmlContent})
            oViewer.StartPosition = FormStartPosition.CenterParent
            oViewer.ShowDialog()
            Return True
        Catch ex As Exception
            Throw New Exception($"VerAcuseCancelado: {ex.Message}")
        End Try
    End Function


    ''' <summary>
    ''' Flattens the lookup arguments into one space-separated string. ProjectsIds becomes
    ''' "module,project" pairs joined by "|" in the dictionary's enumeration order, followed by
    ''' UUID, BookId, the numeric value of CfdModule and FindOnAllModules as True or False. If
    ''' Guardata and Facturak converted to 1 and 4 with projects 5 and 7, UUID "U", BookId 0 and
    ''' CfdModule Facturak would give "1,5|4,7 U 0 4 True".
    ''' </summary>
    Public Function CreateParameters(ByVal ProjectsIds As Dictionary(Of eCFDModules, Integer), UUID As String, BookId As Integer, CfdModule As eCFDModules, Optional FindOnAllModules As Boolean = True) As String
        Try
            Dim ProjectsIdsValue = String.Empty
            For Each p In ProjectsIds
                ' The "|" separator is added only after something has been written, so the first
                ' pair has none. An empty dictionary leaves the first field empty, and the string
                ' then starts with a space.
                If Not String.IsNullOrWhiteSpace(ProjectsIdsValue) Then
                    ProjectsIdsValue &= "|"
                End If
                ProjectsIdsValue &= $"{CInt(p.Key)},{p.Value}"
            Next
            Return $"{ProjectsIdsValue} {UUID} {BookId} {CInt(CfdModule)} {FindOnAllModules}"
        Catch ex As Exception
            ' Any failure, such as a ProjectsIds of Nothing, is rethrown with its message prefixed
            ' by "VerXml:".
            Throw New Exception($"VerXml: {ex.Message}")
        End Try
    End Function

#End Region

End Module
