Imports System.IO
Imports System.Reflection
Imports CancelaNETWinForms.Forms
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.Facturak
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports Xunit

''' <summary>The jobs of 007's screens, driven through the screens as the option keys open them.</summary>
Public Class CancelaNETFormsTests
    Implements IClassFixture(Of BookedProject)

    ''' <summary>
    ''' One BookedProject is created by xUnit for the whole class and handed to every test's
    ''' constructor, so all tests here share its database and files unless they open a project of
    ''' their own.
    ''' </summary>
    Private ReadOnly project As BookedProject

    Public Sub New(project As BookedProject)
        Me.project = project
        ' Runs before each test, so each test starts with the fixture's project active even when
        ' an earlier test opened and activated a BookedProject of its own.
        project.Activate()
    End Sub

    ''' <summary>A designer control or ribbon item of a form (they are Friend), by name.</summary>
    Friend Shared Function Item(Of T)(form As Form, name As String) As T
        ' Reads the control as a property, because the form exposes its designer members as Friend
        ' properties; NonPublic is what makes them visible here. A misspelt name makes GetProperty
        ' return Nothing and GetValue then throws, and a control of another type fails the CType,
        ' so a renamed or retyped control breaks the test at this line.
        Return CType(form.GetType().GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(form), T)
    End Function

    Private Shared Sub Click(form As Form, barItem As String)
        ' PerformClick raises the bar item's click as a user click would, so the form's own
        ' handler runs on this thread before the call returns.
        Item(Of DevExpress.XtraBars.BarItem)(form, barItem).PerformClick()
    End Sub

    ''' <summary>The table a background load binds to the grid, waited for up to 30 seconds while the form runs.</summary>
    Friend Shared Function LoadedTable(grid As DevExpress.XtraGrid.GridControl, dialogs As Dialogs) As DataTable
        Dim table As DataTable = Nothing
        ' Wall-clock deadline: the loop below gives up 30 seconds from now, whether or not rows
        ' have arrived.
        Dim until As Date = Now.AddSeconds(30)
        ' Keeps waiting while the grid has no table or an empty one. An empty result is therefore
        ' waited on for the full 30 seconds and then returned as it is; only a missing table
        ' fails.
        While Now < until AndAlso (table Is Nothing OrElse table.Rows.Count = 0)
            ' Pumps the form's message queue so work the background load posts back to the UI
            ' thread, such as binding the grid, can run while the test waits.
            Application.DoEvents()
            Threading.Thread.Sleep(20)
            table = TryCast(grid.DataSource, DataTable)
        End While
        ' On failure the message is the collected dialog text, so an error box the form showed
        ' instead of loading appears in the test output.
        Assert.True(table IsNot Nothing, dialogs.All)
        Return table
    End Function

    ''' <summary>Key A / xCNC140010: the PAC, CFD version and production mode are stored; only version index 5 (4.0) is accepted.</summary>
    <Fact>
    Public Sub CancellationConfigFormSavesThePacSettingsAndRefusesAnotherCfdVersion()
        ' Dialogs collects the text of every message shown while it is alive; the asserts below
        ' search its All string for expected wording.
        Using dialogs As New Dialogs(DialogResult.OK)
            Using form As New CancellationConfigForm()
                form.Show()
                ' The combo's items follow the enum's order, so the enum value doubles as the item
                ' index.
                Item(Of DevExpress.XtraEditors.ComboBoxEdit)(form, "PSECFDIComboBoxEdit").SelectedIndex = CInt(CLS_GeneralConfigInfo.ePSECFDI.WebSiempre)
                Item(Of DevExpress.XtraEditors.CheckEdit)(form, "EnProduccionCheckEdit").Checked = True
                ' Index 3 is a version the form must refuse; the save below is expected to report
                ' the required version by its enum name instead of storing anything.
                Item(Of DevExpress.XtraEditors.ComboBoxEdit)(form, "VersionCFDComboBoxEdit").SelectedIndex = 3
                Click(form, "GuardarBarButtonItem")
                Assert.Contains("Version_4_0_CFDI_PAC_2022", dialogs.All)
                ' A configuration read back with Id 0 means the refused save stored no record.
                Assert.Equal(0, New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_GeneralConfigBAL().LoadGeneralConfiguracion().Id)

                ' Index 5 is the one accepted version, matching the Version_4_0_CFDI_PAC_2022
                ' checked after the form is closed.
                Item(Of DevExpress.XtraEditors.ComboBoxEdit)(form, "VersionCFDComboBoxEdit").SelectedIndex = 5
                Click(form, "GuardarBarButtonItem")
                Assert.Contains("Configuración guardada correctamente.", dialogs.All)
            End Using
        End Using
        ' Read with a new BAL after the form is disposed, so the values come from storage and not
        ' from the form's own objects.
        Dim saved = New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_GeneralConfigBAL().LoadGeneralConfiguracion()
        Assert.Equal(CLS_GeneralConfigInfo.eCFDVersion.Version_4_0_CFDI_PAC_2022, saved.CFDVersion)
        Assert.Equal(CLS_GeneralConfigInfo.ePSECFDI.WebSiempre, saved.PSECFDIconsultas)
        Assert.True(saved.CFDIEnProduccion)
    End Sub

    ''' <summary>CFGA / xCNC100120: no settings file is written without the administrator's e-mail; with it, the settings are saved.</summary>
    <Fact>
    Public Sub CancelacionConfigFormNeedsTheAdministratorEmailToSave()
        Dim fileName As String = "CancelacionConfig_1.xml"
        ' Starts from no settings file, so a file left by another test cannot already hold the
        ' values asserted here; File.Delete does nothing when the file is absent.
        File.Delete(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, fileName))
        Using dialogs As New Dialogs(DialogResult.OK)
            Using form As New CancelacionConfigForm()
                form.Show()
                Item(Of DevExpress.XtraEditors.TextEdit)(form, "AdminEmailTextEdit").Text = ""
                Item(Of DevExpress.XtraEditors.SpinEdit)(form, "AttempsSpinEdit").Value = 7
                Click(form, "GuardarBarButtonItem")
                Assert.Contains("El correo del administrador es obligatorio.", dialogs.All)
                ' With the e-mail blank nothing may be written, so whatever LoadFromFile now
                ' returns must not carry the 7 typed into the spin editor.
                Assert.NotEqual(7, CLS_CancelacionConfig_Info.LoadFromFile(fileName).GeneralConfig.Attemps)

                Item(Of DevExpress.XtraEditors.TextEdit)(form, "AdminEmailTextEdit").Text = "admin@correo.example"
                Click(form, "GuardarBarButtonItem")
            End Using
        End Using
        ' Read after the form is gone: the second Guardar, with the e-mail filled in, must have
        ' written both the e-mail and the attempt count.
        Dim saved = CLS_CancelacionConfig_Info.LoadFromFile(fileName).GeneralConfig
        Assert.Equal("admin@correo.example", saved.AdminEmail)
        Assert.Equal(7, saved.Attemps)
    End Sub

    ''' <summary>CFGA: each company added with Aceptar is listed at once, the selected one is the one removed, and Guardar keeps the other.</summary>
    <Fact>
    Public Sub CancelacionConfigFormListsTheAddedCompaniesAndRemovesTheSelectedOne()
        Dim fileName As String = "CancelacionConfig_1.xml"
        File.Delete(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, fileName))
        ' The project lookup offers the projects of Projects.sys.
        Dim projectsFile As String = New LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer.CLS_Project().FilePath
        ' Two projects, Id 1 and Id 2, named "Empresa 1" and "Empresa 2", for the lookup to offer.
        Dim projects = {1, 2}.Select(Function(id) New LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects.CLS_ProjectInfo With {.Id = id, .ConfigurationName = "Empresa " & id}).ToList()
        Using stream = File.Create(projectsFile)
            ' The explicit root gives the list a <Projects> root element instead of the
            ' serializer's default root name for a list.
            Call New Xml.Serialization.XmlSerializer(projects.GetType(), New Xml.Serialization.XmlRootAttribute("Projects")).Serialize(stream, projects)
        End Using
        Try
            Using dialogs As New Dialogs(DialogResult.OK)
                Using form As New CancelacionConfigForm()
                    form.Show()
                    ' Switches to the second tab page before using the company buttons, as a user
                    ' would.
                    Item(Of DevExpress.XtraTab.XtraTabControl)(form, "XtraTabControl1").SelectedTabPage = Item(Of DevExpress.XtraTab.XtraTabPage)(form, "XtraTabPage2")
                    Dim view = Item(Of DevExpress.XtraGrid.Views.Grid.GridView)(form, "ProjectsGridView")
                    ' Each pair is an RFC and the project Id picked for it; every pass opens the
                    ' add editor, fills it and accepts it with Aceptar.
                    For Each company In {("AAA010101AAA", 1), ("BBB020202BBB", 2)}
                        Item(Of Button)(form, "AddProjectSimpleButton").PerformClick()
                        Item(Of DevExpress.XtraEditors.TextEdit)(form, "RFCTextEdit").Text = company.Item1
                        ' The EditValue is a project Id, which must be one of the Ids written to
                        ' Projects.sys above.
                        Item(Of DevExpress.XtraEditors.LookUpEdit)(form, "IdProjectLookUpEdit").EditValue = company.Item2
                        Item(Of Button)(form, "OkSimpleButton").PerformClick()
                    Next
                    ' Both companies must be listed before anything is saved, one row per Aceptar.
                    Assert.Equal(2, view.RowCount)
                    ' Row handle 1 is the second company added ("BBB020202BBB"), so removing the
                    ' focused row should leave only "AAA010101AAA".
                    view.FocusedRowHandle = 1
                    Item(Of Button)(form, "RemoveProjectSimpleButton").PerformClick()
                    ' Without the administrator e-mail the save would be refused, as the previous
                    ' test shows.
                    Item(Of DevExpress.XtraEditors.TextEdit)(form, "AdminEmailTextEdit").Text = "admin@correo.example"
                    Click(form, "GuardarBarButtonItem")
                End Using
            End Using
        Finally
            ' Removes the projects file written above even when the form steps fail, so later
            ' tests do not see these two projects.
            File.Delete(projectsFile)
        End Try
        ' The saved list must be exactly the one RFC left in the grid.
        Assert.Equal({"AAA010101AAA"}, CLS_CancelacionConfig_Info.LoadFromFile(fileName).ProjectsConfig.Select(Function(p) p.RFC))
    End Sub

    ''' <summary>PCAN 0 / CancelacionForm: the requests still in process of that type load into the grid; answered ones stay out.</summary>
    <Fact>
    Public Sub PendingListPcanLoadsThePendingRequestsIntoItsGrid()
        ' Gives the active project the company RFC that the requests below are issued under.
        project.SetDocument("eFact_CompanyInfo", "Rfc", Project.Rfc, "RazonSocial", "Empresa de pruebas")
        Dim tipo = Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.EntregaLibre
        Dim bal As New Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL()
        Dim pending As New List(Of String)
        ' Three requests with totals 100, 200 and 300; only i = 1 and i = 2 are still in process,
        ' and only their UUIDs are expected in the grid.
        For i = 1 To 3
            ' Upper-case GUIDs as UUIDs, so each run's rows differ from those of earlier runs in
            ' the same database.
            Dim uuid As String = Guid.NewGuid().ToString().ToUpperInvariant()
            Dim estatus = If(i < 3, Facturak.CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso, Facturak.CLS_ComprobanteInfo.eEstatusCancelacion.Cancelado)
            bal.Save(New Facturak.EntityObjects.CLS_FacturasCancelacion_Info With {.UUID = uuid, .Tipo = tipo, .RFCEmisor = Project.Rfc,
                     .RFCReceptor = "XAXX010101000", .FechaEmision = Today, .FechaSolicitud = Now, .Total = 100 * i, .EstatusCancelacion = estatus})
            If i < 3 Then pending.Add(uuid)
        Next
        Dim table As DataTable = Nothing
        Using dialogs As New Dialogs(DialogResult.OK)
            ' TipoPendiente is set before Show, so the load started by showing the form is already
            ' limited to this type.
            Using form As New CancelacionForm With {.TipoPendiente = tipo}
                form.Show()
                table = LoadedTable(Item(Of DevExpress.XtraGrid.GridControl)(form, "FacturasGridControl"), dialogs)
            End Using
        End Using
        ' Sorted on both sides so only membership counts: exactly the two in-process UUIDs, and
        ' the cancelled third one absent.
        Assert.Equal(pending.OrderBy(Function(u) u), table.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("UUID"))).OrderBy(Function(u) u))
    End Sub

    ''' <summary>CNR / xCNR100011: "Acuses de solicitud" fetches the stored request acuse to open, not the final one.</summary>
    <Fact>
    Public Sub CancellationHistoryOpensTheRequestAcuseOnTheRequestButton()
        Dim uuid As String = Guid.NewGuid().ToString().ToUpperInvariant()
        Dim bal As New Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL()
        ' Save returns the new record's Id, which SaveFile uses to attach the acuses to this
        ' request.
        Dim id As Integer = bal.Save(New Facturak.EntityObjects.CLS_FacturasCancelacion_Info With {.UUID = uuid, .RFCEmisor = Project.Rfc,
                                     .RFCReceptor = "XAXX010101000", .FechaEmision = Today, .FechaSolicitud = Now, .Total = 100})
        ' Two stored acuses of different kinds and contents under distinct names; which one shows
        ' up in the temporary folder tells which kind the button fetched.
        bal.SaveFile(id, $"AcuseSolicitudCancelacion_{uuid}.pdf", "AcuseCancelacionSolicitud", {1})
        bal.SaveFile(id, $"AcuseEstatusFinal_{uuid}.pdf", "AcuseCancelacionFinal", {2})
        Using dialogs As New Dialogs(DialogResult.OK), form As New xCNR100011()
            form.Show()
            ' A table with just UUID and RFCEmisor is bound straight to the grid, standing in for
            ' a search, so the button's handler reads the row from it.
            Dim table As New DataTable()
            table.Columns.Add("UUID")
            table.Columns.Add("RFCEmisor")
            table.Rows.Add(uuid, Project.Rfc)
            Item(Of DevExpress.XtraGrid.GridControl)(form, "ComprobantesGridControl").DataSource = table
            Dim view = Item(Of DevExpress.XtraGrid.Views.Grid.GridView)(form, "ComprobantesGridView")
            view.FocusedRowHandle = 0
            ' The row is both focused and selected so it counts as the current row whichever of
            ' the two the handler reads.
            view.SelectRow(0)
            Click(form, "AcuseSolicitudBarButtonItem")
        End Using
        ' The acuse to open is written to the temporary folder before the shell is asked to open it.
        Assert.True(File.Exists(Path.Combine(Path.GetTempPath(), $"AcuseSolicitudCancelacion_{uuid}.pdf")))
        ' The final acuse must not have been written, which shows the request button asked for the
        ' request kind only.
        Assert.False(File.Exists(Path.Combine(Path.GetTempPath(), $"AcuseEstatusFinal_{uuid}.pdf")))
    End Sub

    ''' <summary>CNR / xCNR100011 with a second company first in the configuration: a search whose status query fails, and the status and acuse of that company's row, each use its project and leave CONFIG on the starting one.</summary>
    <Fact>
    Public Sub CancellationHistoryWorksOnARowOfAnotherCompanyAndComesBackToTheStartingProject()
        Const otherRfc As String = "OTR010101AB1"
        Dim projectsFile As String = New LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer.CLS_Project().FilePath
        Dim configFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CancelacionConfig_1.xml")
        Dim uuid As String = Guid.NewGuid().ToString().ToUpperInvariant()
        ' Reads CONFIG when called, not when defined: describe(2) runs while the other project is
        ' active and describe(1) after the shared project is activated again, so each record takes
        ' the database names of the project active at that moment.
        Dim describe = Function(id As Integer)
                           Dim c = LORVAVEX.PROCNASA.GLOBAL.CONFIG
                           Return New LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects.CLS_ProjectInfo With {.Id = id, .ConfigurationName = "Empresa " & id,
                               .EbookServer = c.Server, .EbookUser = c.Username, .EbookPassword = c.Password, .EbookDatabase = c.DbSystem,
                               .EstuderServer = c.Server, .EstuderUser = c.Username, .EstuderPassword = c.Password, .EstuderDatabase = c.DbEstuder,
                               .PasswordServer = c.Server, .PasswordUser = c.Username, .PasswordPassword = c.Password, .PasswordDatabase = c.DbPass}
                       End Function
        ' The second project is opened first, so the saves below, made before project.Activate(),
        ' go to its database.
        Using other As New BookedProject(), dialogs As New Dialogs(DialogResult.OK)
            other.SetDocument("eFact_CompanyInfo", "Rfc", otherRfc, "RazonSocial", "Otra empresa")
            Dim bal As New Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL()
            ' This request, with the other company as issuer, exists only in the other project's
            ' data.
            Dim id As Integer = bal.Save(New Facturak.EntityObjects.CLS_FacturasCancelacion_Info With {.UUID = uuid, .RFCEmisor = otherRfc,
                                         .RFCReceptor = "XAXX010101000", .FechaEmision = Today, .FechaSolicitud = Now, .Total = 100})
            bal.SaveFile(id, $"AcuseEstatusFinal_{uuid}.pdf", "AcuseCancelacionFinal", {2})
            ' Project 2 is placed first, so the form meets the other company before the starting
            ' one.
            Dim projects = New List(Of LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects.CLS_ProjectInfo) From {describe(2)}
            ' Switches back, so the form is opened with project 1 as the starting project that
            ' CONFIG must still point to at each check.
            project.Activate()
            project.SetDocument("eFact_CompanyInfo", "Rfc", Project.Rfc, "RazonSocial", "Empresa de pruebas")
            projects.Add(describe(1))
            Using stream = File.Create(projectsFile)
                Call New Xml.Serialization.XmlSerializer(projects.GetType(), New Xml.Serialization.XmlRootAttribute("Projects")).Serialize(stream, projects)
            End Using
            Dim settings As New CLS_CancelacionConfig_Info
            ' Same order as Projects.sys: project 2 with the other RFC first, then project 1 with
            ' the shared RFC.
            settings.ProjectsConfig.Add(New CancelacionConfigProjectsConfig With {.ProjectId = 2, .RFC = otherRfc})
            settings.ProjectsConfig.Add(New CancelacionConfigProjectsConfig With {.ProjectId = 1, .RFC = Project.Rfc})
            ' Saved under the same name as configFile, which the Finally below deletes.
            settings.SaveToFile("CancelacionConfig_1.xml")
            Try
                Using form As New xCNR100011()
                    form.Show()
                    ' The search needs the status of the new row, and the status service does not answer.
                    Dim statusUrl As String = Environment.GetEnvironmentVariable("SatCfdiStatusUrl")
                    ' Points the status service at a local port where nothing answers, so the
                    ' status query made during this search fails.
                    Environment.SetEnvironmentVariable("SatCfdiStatusUrl", "http://127.0.0.1:1/ConsultaCFDIService.svc")
                    Item(Of DevExpress.XtraEditors.SimpleButton)(form, "SearchSimpleButton").PerformClick()
                    ' The variable is put back so the later search and status calls run against
                    ' the configured service.
                    Environment.SetEnvironmentVariable("SatCfdiStatusUrl", statusUrl)
                    ' The failed search must be reported in a dialog naming CargarDatos.
                    Assert.Contains("CargarDatos", dialogs.All)
                    ' Even after the failure CONFIG must be back on project 1.
                    Assert.Equal("1", LORVAVEX.PROCNASA.GLOBAL.CONFIG.ProjectCode)

                    Item(Of DevExpress.XtraEditors.SimpleButton)(form, "SearchSimpleButton").PerformClick()
                    Dim view = Item(Of DevExpress.XtraGrid.Views.Grid.GridView)(form, "ComprobantesGridView")
                    ' Finds the grid row holding the other company's request; First throws if the
                    ' search did not list it.
                    Dim row As Integer = Enumerable.Range(0, view.DataRowCount).First(Function(h) CStr(view.GetRowCellValue(h, "UUID")) = uuid)
                    view.FocusedRowHandle = row
                    view.SelectRow(row)
                    Click(form, "StatusBarButtonItem")
                    ' The status shown for the row must be "Estado: No Encontrado", and CONFIG
                    ' must return to project 1 afterwards.
                    Assert.Contains("Estado: No Encontrado", dialogs.All)
                    Assert.Equal("1", LORVAVEX.PROCNASA.GLOBAL.CONFIG.ProjectCode)

                    ' The row is selected again so the acuse action works on the same request.
                    view.SelectRow(row)
                    Click(form, "AcuseCancelacionBarButtonItem")
                    ' The final acuse exists only in the other project's data, so finding it in
                    ' the temporary folder shows the form read from that project.
                    Assert.True(File.Exists(Path.Combine(Path.GetTempPath(), $"AcuseEstatusFinal_{uuid}.pdf")), dialogs.All)
                    Assert.Equal("1", LORVAVEX.PROCNASA.GLOBAL.CONFIG.ProjectCode)
                End Using
            Finally
                ' Both files written for this test are removed even when an assert fails, so the
                ' next tests see neither the two projects nor this configuration.
                File.Delete(projectsFile)
                File.Delete(configFile)
            End Try
        End Using
    End Sub

    ''' <summary>PCAN: a request whose issuer RFC is blank, not null, counts as one whose data is still to be filled.</summary>
    <Fact>
    Public Sub PendingListPcanCountsABlankFieldAsMissing()
        Dim table As New DataTable()
        ' The table is built by hand with the columns the pending list shows; the form is never
        ' shown, so only the field check itself runs.
        For Each column In {"UUID", "RFCEmisor", "EmisorRazonSocial", "RFCReceptor", "ReceptorRazonSocial", "FechaEmision", "FechaSolicitudCancelacion", "Total"}
            table.Columns.Add(column)
        Next
        ' RFCEmisor is an empty string, not DBNull, which is the case this test covers.
        Dim row = table.Rows.Add(Guid.NewGuid().ToString(), "", "Emisor", Project.Rfc, "Empresa de pruebas", Today, Now, 100)
        Using form As New CancelacionForm()
            Assert.True(form.TheRecordHasFieldsToFill(row))
        End Using
    End Sub

    ''' <summary>PCANA / PendingCancellationsForm: after a request of the company, no selected request of a receiver outside the configuration is answered.</summary>
    <Fact>
    Public Sub PcanaAnswersNoRequestOfAReceiverOutsideTheConfiguration()
        Dim tipo = Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.CancelacionesAProveedores
        ' A project of its own for answering, plus Dialogs created with Yes.
        Using answering As New BookedProject(), dialogs As New Dialogs(DialogResult.Yes)
            answering.SetDocument("eFact_CompanyInfo", "Rfc", Project.Rfc, "RazonSocial", "Empresa de pruebas")
            ' The general configuration is written with production mode off.
            answering.SetDocument("eFact_GeneralConfig", "CFDIEnProduccion", False, "CFDVersion", CInt(CLS_GeneralConfigInfo.eCFDVersion.Version_4_0_CFDI_PAC_2022), "PSECFDI", 0)
            ' The user sees every request (classification DEFAULT).
            Dim clasificaciones As New CLS_ClasificacionUsuario_BAL()
            ' The classification book must exist before any classification can be saved into it.
            Call New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Book With {.ConnectionString = answering.Book}.CreateBook(clasificaciones.GetBookStructure("CancelaNet"))
            ' Links the current user's initials to the DEFAULT classification, so the form lists
            ' every request to this user.
            clasificaciones.Save(New CLS_ClasificacionUsuario_Info With {.Clave = "DEFAULT", .Clasificacion = "DEFAULT",
                                 .Usuarios = New List(Of CLS_ClasificacionUsuario_Info.DetailsInfo) From {New CLS_ClasificacionUsuario_Info.DetailsInfo With {.Usuario_ = LORVAVEX.PROCNASA.GLOBAL.gUsuario.Iniciales}}})
            ' Three in-process requests from the same issuer: one whose receiver is the company's
            ' RFC and two whose receiver is "ZZZ010101ZZ1", all expected in the grid.
            For Each receptor In {Project.Rfc, "ZZZ010101ZZ1", "ZZZ010101ZZ1"}
                Call New Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL().Save(New Facturak.EntityObjects.CLS_FacturasCancelacion_Info With {.UUID = Guid.NewGuid().ToString().ToUpperInvariant(),
                     .Tipo = tipo, .RFCEmisor = "PRO010101BBB", .RFCReceptor = receptor, .FechaEmision = Today, .FechaSolicitud = Now, .Total = 100, .EstatusCancelacion = Facturak.CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso})
            Next
            Using form As New PendingCancellationsForm With {.TipoPendiente = tipo}
                form.Show()
                ' All three requests must load before the answer is tried.
                Assert.Equal(3, LoadedTable(Item(Of DevExpress.XtraGrid.GridControl)(form, "FacturasGridControl"), dialogs).Rows.Count)
                ' Every row is selected, so the answer covers the company's request and both of
                ' the others.
                Item(Of DevExpress.XtraGrid.Views.Grid.GridView)(form, "FacturasGridView").SelectAll()
                Click(form, "RechazarCancelacionBarButtonItem")
                ' The answer runs in the background; the loop waits up to 30 seconds for the
                ' summary dialog containing "Respondidos".
                Dim until As Date = Now.AddSeconds(30)
                While Now < until AndAlso Not dialogs.All.Contains("Respondidos")
                    Application.DoEvents()
                    Threading.Thread.Sleep(20)
                End While
            End Using
            ' Of the three selected requests exactly one, the company's own, counts as answered.
            Assert.Contains("Respondidos 1 de 3", dialogs.All)
        End Using
    End Sub

    ''' <summary>CancelacionResponseForm (the answer form of CNAA): Aplicar with only a reason keeps on the rows the e-mail of the supplier's record.</summary>
    <Fact>
    Public Sub AnswerFormApplyingOnlyAReasonKeepsTheSupplierEmail()
        Const Proveedor As String = "PRO030303DDD"
        Dim supplier As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_SupplierBAL()
        Dim books As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Book With {.ConnectionString = project.Book}
        ' Creates the supplier book only when it is missing, so running the test again does not
        ' recreate it.
        If Not books.ChkifBookExists("eFact_Supplier") Then books.CreateBook(supplier.GetBookStructure("CancelaNet"))
        ' The supplier's record carries the e-mail that the answer form must keep on the row.
        project.SetDocument("eFact_Supplier", "Rfc", Proveedor, "RazonSocial", "Proveedor", "Email", "proveedor@correo.example")
        Dim uuid As String = Guid.NewGuid().ToString().ToUpperInvariant()
        ' A received request from that supplier to the company, still in process.
        Call New Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL().Save(New Facturak.EntityObjects.CLS_FacturasCancelacion_Info With {.UUID = uuid,
             .Tipo = Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.Recibidas, .RFCEmisor = Proveedor, .RFCReceptor = Project.Rfc,
             .FechaEmision = Today, .FechaSolicitud = Now, .Total = 100, .EstatusCancelacion = Facturak.CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso})
        Using dialogs As New Dialogs(DialogResult.OK)
            ' UUIDs is set before Show, so the form loads only this request.
            Using form As New CancelacionResponseForm With {.UUIDs = New List(Of String) From {uuid}}
                form.Show()
                ' The form's own bound table: the asserts below read the rows the form itself
                ' changed.
                Dim table = LoadedTable(Item(Of DevExpress.XtraGrid.GridControl)(form, "SolicitudesGridControl"), dialogs)
                Item(Of TextBox)(form, "MotivoTextBox").Text = "Factura duplicada"
                ' Aplicar with only a reason typed in; it must fill the reason on the rows and
                ' leave the supplier's e-mail there.
                Item(Of DevExpress.XtraEditors.SimpleButton)(form, "AplicarSimpleButton").PerformClick()
                Assert.Equal("proveedor@correo.example", CStr(table.Rows(0)("EmailEmisor")))
                Assert.Equal("Factura duplicada", CStr(table.Rows(0)("MotivoCancelacion")))
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' CNAA / CancelacionCfdiForm: a supplier's request received through the PAC is listed; answered
    ''' through CLS_Cancelacion_BAL (as the answer form hands its rows over) it reaches the PAC with
    ''' its UUID and the supplier gets the acceptance mail filled with the request's data.
    ''' </summary>
    <Fact>
    Public Sub CnaaListsASupplierRequestWhoseAnswerReachesThePacAndIsMailedToTheSupplier()
        Const Proveedor As String = "PRO010101BBB"
        ' Dialogs created with No.
        Using answering As New BookedProject(), dialogs As New Dialogs(DialogResult.No)
            ' Production mode on and the configured CFD version.
            answering.SetDocument("eFact_GeneralConfig", "CFDIEnProduccion", True, "CFDVersion", CInt(CLS_GeneralConfigInfo.eCFDVersion.Version_4_0_CFDI_PAC_2022), "PSECFDI", 0)
            answering.SetDocument("eFact_CompanyInfo", "Rfc", Project.Rfc, "RazonSocial", "Empresa de pruebas")
            ' The PAC and its account credentials in the configuration of the project that
            ' answers.
            answering.SetDocument("eFact_ConfiguracionPAC", "PAC", "InvoiceOne", "UsuarioPAC", "cuenta", "PasswordPAC", "secreto")
            ' The purchased-folios control is filled with a count of 10.
            answering.SetDocument("eFact_FoliosControl", "FoliosComprados", 10)
            Dim uuid As String = Guid.NewGuid().ToString().ToUpperInvariant()
            ' Adds the CFDI issued by the supplier to the company, total 1160.0, under the UUID
            ' the request uses.
            answering.AddCfdi(uuid, Proveedor, Project.Rfc, 1160.0, "Cancelable con aceptación")
            ' Puts the supplier's cancellation request for this UUID to the PAC, so the request
            ' the form lists also exists there.
            Call New CFDLib.Bussines.FacturaHandler().InvoiceOneCancelaCFDI(True, "proveedor", "clave", Proveedor, Project.Rfc, 1160.0, uuid, Nothing, "", "02", "")
            ' The stored request carries the folio, the names and the total that the mail body may
            ' show.
            Call New Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL().Save(New Facturak.EntityObjects.CLS_FacturasCancelacion_Info With {
                .UUID = uuid, .Tipo = Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.Recibidas, .RFCEmisor = Proveedor,
                .EmisorRazonSocial = "Proveedor de pruebas", .RFCReceptor = Project.Rfc, .ReceptorRazonSocial = "Empresa de pruebas", .FolioSerie = "A",
                .FolioNumber = "15", .FechaEmision = Today, .FechaSolicitud = Now, .Total = 1160, .EstatusCancelacion = Facturak.CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso})
            Dim listed As DataTable
            Using form As New CancelacionCfdiForm()
                form.Show()
                ' The list the form loads is the source of the row that is answered below, as the
                ' answer form hands its rows over.
                listed = LoadedTable(Item(Of DevExpress.XtraGrid.GridControl)(form, "FacturasGridControl"), dialogs)
            End Using
            ' Clone copies the columns only; ImportRow then copies the one row, and Single throws
            ' unless exactly one listed row has this UUID.
            Dim answered As DataTable = listed.Clone()
            answered.ImportRow(listed.Rows.Cast(Of DataRow)().Single(Function(r) CStr(r("UUID")) = uuid))
            ' What the answer form's "Aplicar a todo" writes on each row.
            answered.Columns.Add("CorreoInterno")
            ' Stands in for what the answer form writes; the added CorreoInterno column is not
            ' part of the listed table.
            answered.Rows(0)("EmailEmisor") = "proveedor@correo.example"
            answered.Rows(0)("CorreoInterno") = "interno@correo.example"
            answered.Rows(0)("MotivoCancelacion") = "Factura duplicada"
            ' Mail is dropped as files into the "new" folder under the directory named by
            ' CANCELANET_SMTP_DIR.
            Dim inbox = IO.Path.Combine(Environment.GetEnvironmentVariable("CANCELANET_SMTP_DIR"), "new")
            ' The files already there are recorded, so the message sent by this test can be told
            ' apart from older ones.
            Dim before = IO.Directory.GetFiles(inbox)
            Dim messages As New List(Of String)
            Dim callback As New CLS_BackgroundCallBack()
            ' Each progress callback adds one line built from StepCustom, MssgGral and MssgError.
            AddHandler callback.GralCallBack, Sub(sender, e) messages.Add($"{e.Response.StepCustom}: {e.Response.MssgGral} {e.Response.MssgError}")

            ' Answers the request with the answering project's folder as current directory.
            Call New CLS_Cancelacion_BAL() With {.CurrentDirectory = answering.Folder}.ReponderSolicitudesCancelacion(callback, answered, True)

            ' The PAC's log must show a respond operation for this UUID.
            Assert.Contains($"""op"": ""respond"", ""uuid"": ""{uuid}""", answering.PacLog())
            ' Exactly one new message must have appeared; Single fails if none was written or
            ' several were.
            Dim mail = IO.File.ReadAllText(IO.Directory.GetFiles(inbox).Except(before).Single())
            ' The headers end at the first blank line, found as two LF characters in a row.
            Dim headers = mail.Substring(0, mail.IndexOf(vbLf & vbLf))
            ' The body after the headers is base64; line breaks are removed before decoding it as
            ' UTF-8.
            Dim body = Text.Encoding.UTF8.GetString(Convert.FromBase64String(mail.Substring(headers.Length).Replace(vbLf, "").Replace(vbCr, "")))
            Assert.Contains("proveedor@correo.example", headers)
            ' The subject must be written as a UTF-8 Q-encoded word.
            Assert.Contains("Subject: =?utf-8?Q?INFOSAT:", headers)
            ' No "[" may appear anywhere in the headers.
            Assert.DoesNotContain("[", headers)
            ' The body must carry the request's UUID, the company name and the reason.
            Assert.Contains(uuid, body)
            Assert.Contains("Empresa de pruebas", body)
            Assert.Contains("Factura duplicada", body)
            ' No "@Tabla" text may be left in the body, so that placeholder must have been
            ' replaced.
            Assert.DoesNotContain("@Tabla", body)
        End Using
    End Sub

End Class
