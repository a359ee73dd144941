Imports System.IO
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.CancelaNET
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports Xunit

''' <summary>The table check (CHK / CHKAUTO) on a fresh database.</summary>
Public Class TableCheckTests
    Implements IClassFixture(Of CheckedProject)

    ''' <summary>
    ''' xUnit builds this fixture once for the class and hands the same instance to every test in
    ''' it.
    ''' </summary>
    Private ReadOnly project As CheckedProject

    ''' <summary>
    ''' xUnit creates a new test-class instance for each test, so Activate runs before every test.
    ''' This redoes the project's setup even if another class changed the shared global state in
    ''' between.
    ''' </summary>
    Public Sub New(project As CheckedProject)
        Me.project = project
        project.Activate()
    End Sub

    <Fact>
    Public Sub TableCheckOnAFreshDatabaseCreatesTheCancellationBookAndThePendingProcedure()
        ' When the check fails, CheckResult holds its message as a String. That message becomes
        ' the assertion text.
        Assert.False(TypeOf project.CheckResult Is String, $"La verificación de tablas falló: {project.CheckResult}")
        Assert.True(New CLS_Book With {.ConnectionString = project.Book}.ChkifBookExists("eFactCancelacion"))
        Assert.True(SqlHelper.StoreProcedureExists("SP_CancelaNet_CancelacionesPendientes"))
        ' Both parameters are 1. The test only checks that the result has a FechaAlta column, not
        ' that any rows come back.
        Dim pending = project.Query("EXEC SP_CancelaNet_CancelacionesPendientes @p0, @p1", 1, 1)
        Assert.Contains("FechaAlta", pending.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
    End Sub

    <Fact>
    Public Sub ASecondTableCheckKeepsTheDashboardButtonsFilledAndTheMenuOptionsOnTheirDashboards()
        ' This runs the check again on a catalog the fixture already checked. The assertions below
        ' then confirm that the repeat left buttons and menu options intact.
        Call New CLS_Cancelacion_CHK().ExecuteAssemblyBookStructure()

        Dim buttons = project.Query("SELECT IdConfiguracion, Code, Prompt FROM dbEfConf20Btn")
        Assert.Equal(16, buttons.Rows.Count)
        ' CStr on a DBNull cell throws, so a null Code or Prompt fails the test as an exception
        ' rather than through the assertion message.
        Assert.All(buttons.Rows.Cast(Of DataRow), Sub(r) Assert.True(CInt(r(0)) > 0 AndAlso CStr(r(1)) <> "" AndAlso CStr(r(2)) <> "", String.Join(", ", r.ItemArray)))
        Dim menu As New CLS_MENU()
        ' Each key is a menu option name and each value is a dashboard code. Assert.Single
        ' requires exactly one matching CancelaNet option, and its OptionId must equal the
        ' dashboard id found by code.
        For Each item In New Dictionary(Of String, String) From {
                {"Cancelaciones EnProceso Proveedores", CLS_DashboardDefault_BAL.DashboardCancelacionesEnProcesoProveedor},
                {"Cancelaciones Histórico Proveedores", CLS_DashboardDefault_BAL.DashboardCancelacionesHistoricoProveedor},
                {"Cancelaciones EnProceso Clientes", CLS_DashboardDefault_BAL.DashboardCancelacionesEnProcesoCliente},
                {"Cancelaciones Histórico Clientes", CLS_DashboardDefault_BAL.DashboardCancelacionesHistoricoCliente}}
            Dim dashboardId = New CLS_DashboardBAL().GetId(item.Value)
            Dim options = menu.FindBy(New CLS_MenuInfo With {.OptionName = item.Key, .ProgramCode = "CancelaNet"})
            Assert.True(dashboardId > 0, item.Value)
            Assert.Equal(dashboardId, menu.GetMenuOption(Assert.Single(options).Id).OptionId)
        Next
    End Sub

    <Fact>
    Public Sub TableCheckStoresTheIconOfEveryDashboardButton()
        ' DISTINCT counts each button once even if it has several attachments, so the result must
        ' match the 16 buttons checked above.
        Assert.Equal(16, project.Query("SELECT DISTINCT RecordId FROM dbFileAttach WHERE TableName = 'dbEfConf20Btn'").Rows.Count)
    End Sub

    <Fact>
    Public Sub ACatalogReloadThatFailsKeepsTheRowsTheCatalogHad()
        ' The current MotivoCancelacion rows gain a column that does not belong to the catalog.
        ' This makes SaveCatalog throw, after which the header table must still hold its four
        ' rows.
        Dim table = New LORVAVEX.MINETRA.Satelites.Facturak.Business.CLS_CFDIMotivoCancelacionBAL().GetData()
        table.Columns.Add("ColumnaAjena")

        Assert.ThrowsAny(Of Exception)(Function() New CLS_CatalogoSAT_BAL().SaveCatalog("MotivoCancelacion", table))

        Dim header = New CLS_MAESTRA With {.ConnectionString = project.Book}.GetHeaderTableName("MotivoCancelacion")
        Assert.Equal(4, project.Query($"SELECT * FROM [{header}]").Rows.Count)
    End Sub

End Class

''' <summary>CNDP (005's dispatcher) over two companies, each a project of Projects.sys with the AUDITANET data source.</summary>
Public Class PendingRequestsOverCompaniesTests

    ''' <summary>
    ''' Every CFDI in this class is issued by this RFC.
    ''' </summary>
    Private Const Proveedor As String = "PRO010101BBB"

    ''' <summary>The company's RFC, its PAC account in production and, per request to come, the CFDI in its SAT master; the request's RFC and UUID go into Requests.</summary>
    Private Shared Function Company(project As Project, code As Integer, rfc As String, count As Integer, requests As List(Of String())) As CHK_NET.EntityObjects.CLS_ProjectInfo
        ' Activate must come first so that SetDocument, InsertinBook and the final read of
        ' GLOBAL.CONFIG all work on this company's project.
        project.Activate()
        project.SetDocument("eFact_CompanyInfo", "Rfc", rfc, "RazonSocial", "Empresa " & rfc)
        project.SetDocument("eFact_ConfiguracionPAC", "PAC", "InvoiceOne", "UsuarioPAC", "cuenta", "PasswordPAC", "secreto")
        Dim general = New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_GeneralConfigBAL().LoadGeneralConfiguracion()
        ' The configuration is loaded, changed and saved, so only the production flag differs from
        ' the stored configuration.
        general.CFDIEnProduccion = True
        Call New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_GeneralConfigBAL().Save(general)
        ' Each CFDI gets a new uppercase UUID, and the pair {rfc, uuid} is appended to the list
        ' shared by both companies.
        For i = 1 To count
            Dim uuid As String = Guid.NewGuid().ToString().ToUpperInvariant()
            Functions.InsertinBook("gMaestraSAT", New List(Of CLS_FieldValues) From {
                New CLS_FieldValues("UUIDSAT", uuid), New CLS_FieldValues("SerieSAT", "A"), New CLS_FieldValues("FolioSAT", CStr(i)),
                New CLS_FieldValues("RFCEmisorSAT", Proveedor), New CLS_FieldValues("RazonSocialEmisorSAT", "Proveedor"),
                New CLS_FieldValues("RFCReceptorSAT", rfc), New CLS_FieldValues("RazonSocialReceptorSAT", "Empresa " & rfc),
                New CLS_FieldValues("TipoComprobanteSAT", "Ingreso"), New CLS_FieldValues("FechaFacturacionSAT", Today), New CLS_FieldValues("TotalSAT", 1160)}, Nothing, project.Book)
            requests.Add({rfc, uuid})
        Next
        Dim c = [GLOBAL].CONFIG
        ' All three connections use the same server and credentials taken from the active config.
        ' Only the database names differ.
        Return New CHK_NET.EntityObjects.CLS_ProjectInfo With {.Id = code, .ConfigurationName = "Empresa " & rfc,
            .EbookServer = c.Server, .EbookUser = c.Username, .EbookPassword = c.Password, .EbookDatabase = c.DbSystem,
            .EstuderServer = c.Server, .EstuderUser = c.Username, .EstuderPassword = c.Password, .EstuderDatabase = c.DbEstuder,
            .PasswordServer = c.Server, .PasswordUser = c.Username, .PasswordPassword = c.Password, .PasswordDatabase = c.DbPass}
    End Function

    <Fact>
    Public Sub ServerOptionCndpAddsUpTheNewRequestsOfEveryCompany()
        ' The test overwrites this projects file and deletes it in Finally, so any file already at
        ' that path is lost.
        Dim projectsFile As String = New Chk_Net.BusinessLayer.CLS_Project().FilePath
        Using first As New CheckedProject(1), second As New CheckedProject(2)
            Try
                Dim requests As New List(Of String())
                ' The second company is built first, so the first company's project is active once
                ' the list is built. The two companies contribute 1 and 2 requests, which gives
                ' the 3 expected below.
                Dim projects = New List(Of CHK_NET.EntityObjects.CLS_ProjectInfo) From {Company(second, 2, "EMP020202BB2", 1, requests), Company(first, 1, "EMP010101AA1", 2, requests)}
                For Each request In requests
                    ' Every CFDI, including the second company's, is registered through the first
                    ' project. The cancellation is then asked for with motive "02".
                    first.AddCfdi(request(1), Proveedor, request(0), 1160, "Cancelable con aceptación")
                    ' The supplier asks its PAC to cancel it; the request waits for the company's answer.
                    Call New CFDLib.Bussines.FacturaHandler().InvoiceOneCancelaCFDI(True, "proveedor", "clave", Proveedor, request(0), 1160.0, request(1), Nothing, "", "02", "")
                Next
                ' The list is serialized under a "Projects" root, and each entry carries the Id
                ' that ProjectsConfig refers to by ProjectId.
                Using stream = File.Create(projectsFile)
                    Call New Xml.Serialization.XmlSerializer(projects.GetType(), New Xml.Serialization.XmlRootAttribute("Projects")).Serialize(stream, projects)
                End Using
                Dim settings As New CLS_CancelacionConfig_Info
                settings.GeneralConfig.DataSource = "AUDITANET"
                settings.ProjectsConfig.Add(New CancelacionConfigProjectsConfig With {.ProjectId = 1, .RFC = "EMP010101AA1"})
                settings.ProjectsConfig.Add(New CancelacionConfigProjectsConfig With {.ProjectId = 2, .RFC = "EMP020202BB2"})
                ' The file name is relative. The Finally block looks for this file beside the
                ' projects file.
                settings.SaveToFile("CancelacionConfig_1.xml")

                ' The arguments are user, password and option code separated by spaces. If
                ' anything other than a Response comes back, the cast throws.
                Dim response = CType(New CLS_Execute() With {.ExecutionKey = "PRUEBA-CNDP"}.ExecuteOption(Nothing, $"{Project.User} {Project.Password} CNDP", first.Folder), CLS_ServerZeroClient.Response)

                ' The first project is activated again because the option may have left another
                ' company's connection active.
                first.Activate()
                Assert.Equal("Cancelaciones pendientes: 3.", response.Description)
                Dim details = first.Query("SELECT d.Data0, d.Data9 FROM NotificacionesProcesoDet d INNER JOIN NotificacionesProceso p ON p.Id = d.IdProceso WHERE p.Clave = 'CNDP' AND d.ExecutionKey = 'PRUEBA-CNDP'")
                ' Both sides are sorted, so the detail rows may come in any order. Data9 must
                ' carry every request's UUID exactly once.
                Assert.Equal(requests.Select(Function(r) r(1)).OrderBy(Function(u) u), details.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(1))).OrderBy(Function(u) u))
                Assert.All(details.Rows.Cast(Of DataRow), Sub(r) Assert.Equal(Proveedor, CStr(r(0))))
            Finally
                File.Delete(projectsFile)
                File.Delete(Path.Combine(Path.GetDirectoryName(projectsFile), "CancelacionConfig_1.xml"))
            End Try
        End Using
    End Sub

End Class

''' <summary>The jobs of the CancelaNET business layer, on one project with the books they use, against the stand-ins.</summary>
Public Class CancelaNetJobTests
    Implements IClassFixture(Of BookedProject)

    Private Const Proveedor As String = "PRO010101BBB"
    ''' <summary>
    ''' This is kept as an Integer because SetDocument writes it into the general configuration
    ''' document.
    ''' </summary>
    Private Const Cfdi40 As Integer = LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.Facturak.CLS_GeneralConfigInfo.eCFDVersion.Version_4_0_CFDI_PAC_2022
    Private ReadOnly project As BookedProject

    Public Sub New(project As BookedProject)
        Me.project = project
        ' The project is activated per test for the same reason as in TableCheckTests.
        project.Activate()
    End Sub

    ''' <summary>Runs a background job of the business layer on this thread and keeps every message it fires.</summary>
    Private Shared Function Run(job As Action(Of CLS_BackgroundCallBack)) As List(Of CLS_BackgroundResponseInfo)
        Dim messages As New List(Of CLS_BackgroundResponseInfo)
        Dim callback As New CLS_BackgroundCallBack()
        AddHandler callback.GralCallBack, Sub(sender, e) messages.Add(e.Response)
        job(callback)
        Return messages
    End Function

    Private Shared Function Described(messages As List(Of CLS_BackgroundResponseInfo)) As String
        ' This is used only as an assertion message. Trim drops the trailing blanks left when the
        ' error and value parts are empty.
        Return String.Join(" | ", messages.Select(Function(m) $"{m.StepCustom}: {m.MssgGral} {m.MssgError} {m.StrValue}".Trim()))
    End Function

    ''' <summary>
    ''' Each call builds a separate one-row table whose columns are the ones the mass cancellation
    ''' reads. The issuer is the project RFC and IsValid is True.
    ''' </summary>
    Private Function MassCancellationRow(uuid As String, motive As String) As DataRow
        Dim table As New DataTable()
        For Each column In {"UUID", "RFCEmisor", "RFCReceptor", "Total", "FechaEmision", "FechaTimbrado", "Serie", "Folio", "MotivoSAT", "FolioSustitucion", "IsValid"}
            table.Columns.Add(column)
        Next
        ' Rows.Add returns the new row, which stays attached to its table.
        Return table.Rows.Add(uuid, Project.Rfc, "CLI010101CCC", "1160", "2024-05-01", "2024-05-01", "A", "15", motive, "", True)
    End Function

    Private Sub ReadyForCancellation(folios As Integer)
        ' After writing the general configuration, the cached gGeneralConfig is cleared so the
        ' next reader loads what was just written instead of an older copy.
        project.SetDocument("eFact_GeneralConfig", "CFDIEnProduccion", True, "CFDVersion", Cfdi40, "PSECFDI", 0)
        LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig = Nothing
        project.SetDocument("eFact_CompanyInfo", "Rfc", Project.Rfc, "RazonSocial", "Emisor de pruebas")
        project.SetDocument("eFact_ConfiguracionPAC", "PAC", "Comercial", "UsuarioPAC", "cuenta", "PasswordPAC", "secreto")
        ' The certificate is valid from one year before now to one year after, so it is current
        ' whenever the test runs.
        project.SetDocument("eFact_Certificates", "SerialNumber", "30001000000400002434", "ValidFrom", Now.AddYears(-1), "ValidTo", Now.AddYears(1), "Active", True, "PfxPassword", "pfx")
        ' No folios are consumed, so the available count equals folios.
        project.SetDocument("eFact_FoliosControl", "FoliosComprados", folios, "FolioConsumidos", 0)
    End Sub

    <Fact>
    Public Sub MassCancellationCancelsAValidCfdiAtThePacAndKeepsTheAcuse()
        ReadyForCancellation(10)
        Dim uuid As String = Guid.NewGuid().ToString().ToUpperInvariant()
        project.AddCfdi(uuid, Project.Rfc, "CLI010101CCC", 1160, "Cancelable sin aceptación")

        ' A single row with motive "02" goes through CancelacionMasiva. The stored record must
        ' then be Cancelado, and its Acuse must name the UUID.
        Dim messages = Run(Sub(callback) Call New CLS_ComprobantesACancelar_BAL().CancelacionMasiva(New List(Of DataRow) From {MassCancellationRow(uuid, "02")}, callback, "", ""))

        Dim stored = New CLS_ComprobantesACancelar_BAL().GetEntityObject(uuid)
        Assert.True(stored.Cancelado, stored.Observaciones)
        Assert.Contains(uuid, stored.Acuse)
        Assert.True(messages.Any(Function(m) m.StepCustom = "FINISHED"), Described(messages))
    End Sub

    <Fact>
    Public Sub MassCancellationRefusesAReasonOutsideTheCatalog()
        ReadyForCancellation(10)
        Dim uuid As String = Guid.NewGuid().ToString().ToUpperInvariant()
        project.AddCfdi(uuid, Project.Rfc, "CLI010101CCC", 1160, "Cancelable sin aceptación")

        ' "07" is expected to be refused per row. The PAC log must not contain the UUID, which
        ' shows nothing was sent.
        Dim messages = Run(Sub(callback) Call New CLS_ComprobantesACancelar_BAL().CancelacionMasiva(New List(Of DataRow) From {MassCancellationRow(uuid, "07")}, callback, "", ""))

        Assert.True(messages.Any(Function(m) m.StepCustom = "ROWMESSAGE" AndAlso m.StrValue.Contains("07")), Described(messages))
        Assert.DoesNotContain(uuid, project.PacLog())
    End Sub

    ''' <summary>Supplier requests waiting for our answer, as the answer forms hand them over (with CorreoInterno).</summary>
    Private Function PendingRequests(count As Integer) As DataTable
        ' This saves count requests whose totals are 100*i, so count 2 gives 100 and 200.
        Dim bal As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL()
        Dim uuids As New List(Of String)
        For i = 1 To count
            uuids.Add(Guid.NewGuid().ToString().ToUpperInvariant())
            bal.Save(New LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info With {
                .UUID = uuids.Last(), .Tipo = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.RespuestaPendienteAProveedor,
                .RFCEmisor = Proveedor, .RFCReceptor = Project.Rfc, .EmailEmisor = "proveedor@correo.example", .FechaEmision = Today, .FechaSolicitud = Now,
                .Total = 100 * i, .EstatusCancelacion = LORVAVEX.MINETRA.Satelites.Facturak.CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso,
                .MotivoCancelacion = "Operación aceptada"})
        Next
        ' Only the first and last UUIDs are queried. For the counts of 1 and 2 used here, that
        ' covers every saved row, and with 1 both parameters are the same UUID.
        Dim rows = project.Query("SELECT * FROM eFactCancelacion WHERE UUID IN (@p0, @p1)", uuids(0), uuids.Last())
        ' CorreoInterno exists only in the returned DataTable, not in eFactCancelacion.
        rows.Columns.Add("CorreoInterno")
        For Each row As DataRow In rows.Rows
            row("CorreoInterno") = "interno@correo.example"
        Next
        Return rows
    End Function

    Private Function StillPending(rows As DataTable) As Integer
        ' This uses the same first and last UUIDs as PendingRequests. It counts rows whose
        ' EstatusCancelacion is still 6.
        Return project.Query("SELECT * FROM eFactCancelacion WHERE UUID IN (@p0, @p1) AND EstatusCancelacion = 6", rows.Rows(0)("UUID"), rows.Rows(rows.Rows.Count - 1)("UUID")).Rows.Count
    End Function

    <Fact>
    Public Sub AnsweringRequestsRecordsTheAnswerOfEverySelectedRow()
        ReadyForCancellation(10)
        ' This rewrites the general configuration with production turned off. The other two fields
        ' keep the values ReadyForCancellation set.
        project.SetDocument("eFact_GeneralConfig", "CFDIEnProduccion", False, "CFDVersion", Cfdi40, "PSECFDI", 0)
        Dim rows = PendingRequests(2)

        Dim messages = Run(Sub(callback) Call New CLS_Cancelacion_BAL() With {.CurrentDirectory = project.Folder}.ReponderSolicitudesCancelacion(callback, rows, True))

        Assert.True(messages.Any(Function(m) m.StepCustom = "FINISHED"), Described(messages))
        Assert.Equal(0, StillPending(rows))
    End Sub

    <Fact>
    Public Sub AnsweringRequestsKeepsEverySupplierAddressGiven()
        ReadyForCancellation(10)
        project.SetDocument("eFact_GeneralConfig", "CFDIEnProduccion", False, "CFDVersion", Cfdi40, "PSECFDI", 0)
        Dim supplier As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_SupplierBAL()
        Dim books As New CLS_Book With {.ConnectionString = project.Book}
        ' The supplier book is created only if it is missing, so the test also runs on a project
        ' that lacks it.
        If Not books.ChkifBookExists("eFact_Supplier") Then books.CreateBook(supplier.GetBookStructure("CancelaNet"))
        project.SetDocument("eFact_Supplier", "Rfc", Proveedor, "RazonSocial", "Proveedor", "Email", "anterior@correo.example")
        Dim rows = PendingRequests(1)
        ' The row carries two addresses joined by ";". The whole string must replace the
        ' supplier's earlier address unchanged.
        rows.Rows(0)("EmailEmisor") = "ana.proveedor@correo.example;proveedor@correo.example"

        Run(Sub(callback) Call New CLS_Cancelacion_BAL() With {.CurrentDirectory = project.Folder}.ReponderSolicitudesCancelacion(callback, rows, True))

        Assert.Equal("ana.proveedor@correo.example;proveedor@correo.example", supplier.GetEntityObjectByRfc(Proveedor).Email)
    End Sub

    <Fact>
    Public Sub TheSummaryTableNamesTheStatusOfEachRequest()
        Dim bal As New CLS_Cancelacion_BAL()
        Dim table = bal.ConfiguracionTablaComprobantes()
        ' Values follow the column order of ConfiguracionTablaComprobantes. The status "EnProceso"
        ' must appear as "En Proceso" in the template.
        table.Rows.Add(1, Proveedor, Project.Rfc, Guid.NewGuid().ToString().ToUpperInvariant(), Now, "Proveedor", "Empresa", Today, 1160D, "EnProceso")

        Assert.Contains("Comentario: En Proceso", bal.GetPlantilla(table))
    End Sub

    <Fact>
    Public Sub AnsweringStopsWhenFewerFoliosRemainThanRowsSelected()
        ' One folio is available but two rows are selected. Because 1 is less than 2, the job must
        ' stop before answering either row.
        ReadyForCancellation(1)
        Dim rows = PendingRequests(2)

        Dim messages = Run(Sub(callback) Call New CLS_Cancelacion_BAL() With {.CurrentDirectory = project.Folder}.ReponderSolicitudesCancelacion(callback, rows, True))

        Assert.True(messages.Any(Function(m) m.StepCustom = "ERROR" AndAlso m.MssgError.Contains("Quedan 1 Folios disponibles")), Described(messages))
        ' Both rows stay pending, so the job did not answer one row and then stop.
        Assert.Equal(2, StillPending(rows))
    End Sub

    <Fact>
    Public Sub PendingSentRequestsAreAskedAtSat()
        ReadyForCancellation(10)
        Dim uuid As String = Guid.NewGuid().ToString().ToUpperInvariant()
        project.AddCfdi(uuid, Project.Rfc, "CLI010101CCC", 1160, "Cancelable con aceptación")
        Call New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL().Save(New LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info With {
            .UUID = uuid, .Tipo = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.RespuestaPendienteDeCliente,
            .RFCEmisor = Project.Rfc, .EmisorRazonSocial = "Emisor de pruebas", .RFCReceptor = "CLI010101CCC", .ReceptorRazonSocial = "Cliente", .FechaEmision = Today,
            .FechaSolicitud = Now, .FechaSolicitudCancelacion = Now, .Total = 1160, .EstatusCancelacion = LORVAVEX.MINETRA.Satelites.Facturak.CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso})
        ' Only one request of this kind was saved for this UUID, which is why TotalPendientes is
        ' expected to be 1.
        Dim pending As New CLS_CancelacionesPendientes_BAL With {.TipoPendiente = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.Enviadas}

        Try
            pending.StartProcess()
        Finally
            ' File.Delete does not throw for a missing file, so this cleanup holds whether or not
            ' StartProcess wrote the file.
            File.Delete(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CancelacionConfig_1.xml"))
        End Try

        Assert.Equal(1, pending.ResultadosCancelacionesPendientes.TotalPendientes)
    End Sub

    <Fact>
    Public Sub ServerOptionCncsaNotifiesTheCancelledInvoicesWithoutAcuse()
        Dim uuid As String = Guid.NewGuid().ToString().ToUpperInvariant()
        ' The record has Estatus "CANCELADO" and no Acuse. CNCSA must list its UUID in Data9 under
        ' this run's ExecutionKey.
        Call New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL().Save(New LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info With {
            .UUID = uuid, .Tipo = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.RespuestaPendienteAProveedor,
            .RFCEmisor = Proveedor, .RFCReceptor = Project.Rfc, .Estatus = "CANCELADO", .FechaEmision = Today, .FechaSolicitud = Now, .Total = 58})

        Dim response = CType(New CLS_Execute() With {.ExecutionKey = "PRUEBA-CNCSA"}.ExecuteOption(Nothing, $"{Project.User} {Project.Password} CNCSA", project.Folder), CLS_ServerZeroClient.Response)

        Assert.True(response.OK, response.Description)
        ' ErrorMessage is shared, so an error left by the option shows up here even when the
        ' Response reports OK.
        Assert.True(String.IsNullOrEmpty(CLS_Execute.ErrorMessage), CLS_Execute.ErrorMessage)
        Dim details = project.Query("SELECT d.Data9 FROM NotificacionesProcesoDet d INNER JOIN NotificacionesProceso p ON p.Id = d.IdProceso WHERE p.Clave = 'CNCSA' AND d.ExecutionKey = 'PRUEBA-CNCSA'")
        Assert.Contains(uuid, details.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))))
    End Sub

End Class

''' <summary>The customer's cancellation check (WELLARIO SOAP service, its stand-in).</summary>
Public Class CustomerServiceTests

    Private Const Proveedor As String = "PRO010101BBB"

    <Fact>
    Public Sub CustomerServiceVerdictComesFromTheService()
        ' The data file is keyed by the uppercase UUID, while the call below passes it in
        ' lowercase. The verdict can only match if the UUID is compared without regard to case.
        Dim data = Path.Combine(Path.GetTempPath(), $"wellario-{Guid.NewGuid():N}.json")
        File.WriteAllText(data, "{""AAAAAAAA-0000-0000-0000-000000000001"": {""estado"": 0, ""mensaje"": ""Cancelable""}}")
        ' A free port is taken first, and WaitFor blocks until the URL answers, so the call below
        ' does not race the process start.
        Dim port = Project.FreePort()
        Using service = Project.StartStub("Wellario", "wellario.py", $"--port {port} --data ""{data}""")
            Try
                Dim url = $"http://127.0.0.1:{port}/ws"
                Project.WaitFor(url)
                Dim wellario As New CLS_WELLARIO_BAL With {.WebServiceUrl = url}

                Dim known = wellario.ComprobarFacturasaCancelar("P", "aaaaaaaa-0000-0000-0000-000000000001", Proveedor, "")

                Assert.Equal(0, known.estado)
                Assert.Equal("Cancelable", known.mensaje)
            Finally
                ' Kill sits in Finally so the process stops even when an assertion fails, before
                ' Using disposes the handle.
                service.Kill()
            End Try
        End Using
    End Sub

End Class
