Imports CancelaNETWinForms.Classes
Imports CancelaNETWinForms.Forms
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.Facturak
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.Classes
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports Xunit

''' <summary>The jobs on AuditaNET's CFDIs (book gMaestraSAT), on a project where the table check (CHK) ran.</summary>
Public Class AuditaNetScreensTests
    Implements IClassFixture(Of CheckedProject)

    ''' <summary>
    ''' xUnit shares this fixture across the class but builds a new test-class instance per test, so
    ''' the constructor runs before each test.
    ''' </summary>
    Private ReadOnly project As CheckedProject

    Public Sub New(project As CheckedProject)
        Me.project = project
        ' Activate runs for every test. The assert stops the test at once when the table check
        ' left a String in CheckResult, and shows that text as the failure.
        project.Activate()
        Assert.False(TypeOf project.CheckResult Is String, $"La verificación de tablas falló: {project.CheckResult}")
    End Sub

    ''' <summary>Stores an issued CFDI of that month of 2025 in gMaestraSAT; returns its UUID.</summary>
    Private Function AddInvoice(mes As String, total As Double) As String
        ' A fresh uppercase GUID per call keeps each stored CFDI distinct, so the asserts can find
        ' it by UUID. Its first four characters also serve as the folio.
        Dim uuid As String = Guid.NewGuid().ToString().ToUpperInvariant()
        ' The billing date stays 10 March 2025 whatever mes is, giving "2025-03-10 00:00:00"; only
        ' MesSAT carries the month passed in.
        Dim fecha As String = New Date(2025, 3, 10).ToString("yyyy-MM-dd HH:mm:ss")
        ' The total goes through InvariantCulture, so 4321.5 is written "4321.5" on any machine
        ' culture.
        Functions.InsertinBook("gMaestraSAT", New List(Of CLS_FieldValues) From {
            New CLS_FieldValues("UUIDSAT", uuid), New CLS_FieldValues("OrigenSAT", "Clientes"), New CLS_FieldValues("TipoComprobanteSAT", "ingreso"),
            New CLS_FieldValues("SerieSAT", "F"), New CLS_FieldValues("FolioSAT", uuid.Substring(0, 4)), New CLS_FieldValues("RFCEmisorSAT", Project.Rfc),
            New CLS_FieldValues("RFCReceptorSAT", "XAXX010101000"), New CLS_FieldValues("MesSAT", mes), New CLS_FieldValues("AnioSAT", "2025", ModEnums.FieldType.Numeric),
            New CLS_FieldValues("TotalSAT", total.ToString(Globalization.CultureInfo.InvariantCulture), ModEnums.FieldType.Numeric),
            New CLS_FieldValues("FechaFacturacionSAT", fecha, ModEnums.FieldType.Date), New CLS_FieldValues("XMLSAT", "<cfdi:Comprobante/>")}, Nothing, project.Book)
        Return uuid
    End Function

    ''' <summary>VERPDFDASH uuid Auditanet: the print format the check registered runs its procedure with the CFDI's Id and shows that CFDI.</summary>
    <Fact>
    Public Sub VerPdfDashShowsThePrintFormatWithTheCfdisData()
        Dim uuid As String = AddInvoice("Marzo", 4321.5)
        Using dialogs As New Dialogs(DialogResult.OK)
            ' The option line has the shape user password VERPDFDASH uuid Auditanet, and the
            ' project's folder is passed with it.
            Call New CLS_Execute().ExecuteOption(Nothing, $"{Project.User} {Project.Password} VERPDFDASH {uuid} Auditanet", project.Folder)
            ' Every check searches dialogs.All: the print format's name and procedure and the UUID
            ' must appear, and the load error must not.
            Assert.Contains("xEBR110014", dialogs.All)
            Assert.DoesNotContain("No fue posible cargar el reporte", dialogs.All)
            Assert.Contains("[GetComprobantesSAT]", dialogs.All)
            Assert.Contains(uuid, dialogs.All)
        End Using
    End Sub

    ''' <summary>PCANC / CfdiCancellationForm: the search loads the month's two issued invoices into the grid, which draws them.</summary>
    <Fact>
    Public Sub CfdiCancellationFormLoadsTheMonthsInvoicesIntoItsGrid()
        ' Two March invoices and one April one, so the search must bring back the March pair only.
        Dim march = {AddInvoice("Marzo", 100), AddInvoice("Marzo", 200)}
        AddInvoice("Abril", 300)
        Dim table As DataTable = Nothing
        Using dialogs As New Dialogs(DialogResult.OK)
            Using form As New CfdiCancellationForm()
                form.Show()
                CancelaNETFormsTests.Item(Of DevExpress.XtraEditors.SpinEdit)(form, "AnioSpinEdit").EditValue = 2025
                ' Index 2 of the month list is the entry the March rows must match, together with
                ' the year 2025 set above.
                CancelaNETFormsTests.Item(Of DevExpress.XtraEditors.ComboBoxEdit)(form, "MonthComboBoxEdit").SelectedIndex = 2
                CancelaNETFormsTests.Item(Of DevExpress.XtraEditors.SimpleButton)(form, "SearchSimpleButton").PerformClick()
                Dim grid = CancelaNETFormsTests.Item(Of DevExpress.XtraGrid.GridControl)(form, "ImportGrid2Control1")
                ' table is declared outside the Using blocks so the UUIDs can still be compared
                ' after the form is disposed.
                table = CancelaNETFormsTests.LoadedTable(grid, dialogs)
                Dim view = CType(grid.MainView, DevExpress.XtraGrid.Views.Grid.GridView)
                Assert.Equal(2, view.RowCount)
                ' The first row starts unticked in the selection column.
                Assert.Equal(False, view.GetRowCellValue(0, "CheckMarkSelection"))
                ' Loading must not show any message box.
                Assert.Empty(dialogs.Shown)
            End Using
        End Using
        ' Both sides are sorted because the grid's order is not checked, only that exactly the two
        ' March UUIDs came back.
        Assert.Equal(march.OrderBy(Function(u) u), table.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("UUID"))).OrderBy(Function(u) u))
    End Sub

    ''' <summary>PCANC / CfdiCancellationForm: with no month chosen the search asks for one; with the database out of reach it reports the error instead of ending the program.</summary>
    <Fact>
    Public Sub CfdiCancellationFormAsksForTheMonthAndReportsAnUnreachableDatabase()
        ' CONFIG is process-wide, so the book string is saved here and restored in Finally;
        ' otherwise later tests would keep the unreachable server.
        Dim book As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.CONN_STRING_BOOK
        Using dialogs As New Dialogs(DialogResult.OK)
            Using form As New CfdiCancellationForm()
                form.Show()
                CancelaNETFormsTests.Item(Of DevExpress.XtraEditors.SpinEdit)(form, "AnioSpinEdit").EditValue = 2025
                ' Index -1 leaves no month chosen, which must bring up the month prompt.
                CancelaNETFormsTests.Item(Of DevExpress.XtraEditors.ComboBoxEdit)(form, "MonthComboBoxEdit").SelectedIndex = -1
                CancelaNETFormsTests.Item(Of DevExpress.XtraEditors.SimpleButton)(form, "SearchSimpleButton").PerformClick()
                Assert.Contains("Debe establecer un mes", dialogs.All)
                CancelaNETFormsTests.Item(Of DevExpress.XtraEditors.ComboBoxEdit)(form, "MonthComboBoxEdit").SelectedIndex = 2
                ' Port 1 on the local machine with Connect Timeout=2 makes the connection fail
                ' within seconds instead of after the default wait.
                LORVAVEX.PROCNASA.GLOBAL.CONFIG.CONN_STRING_BOOK = "Data Source=127.0.0.1,1;User ID=sa;Password=x;Initial Catalog=eBook;Connect Timeout=2"
                Try
                    CancelaNETFormsTests.Item(Of DevExpress.XtraEditors.SimpleButton)(form, "SearchSimpleButton").PerformClick()
                    ' The search runs on the thread held in the form's private CallBack field.
                    ' Reflection fetches that thread so the test can wait for it.
                    Dim load As Threading.Thread = CType(GetType(CfdiCancellationForm).GetField("CallBack", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(form), LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundCallBack).ThreadToRun
                    Dim until As Date = Now.AddSeconds(30)
                    ' DoEvents keeps the UI thread processing messages while waiting, and the
                    ' 30-second bound stops a hung load from blocking the run.
                    While Now < until AndAlso load.IsAlive
                        Application.DoEvents()
                        Threading.Thread.Sleep(20)
                    End While
                Finally
                    LORVAVEX.PROCNASA.GLOBAL.CONFIG.CONN_STRING_BOOK = book
                End Try
                ' Exactly two dialogs are expected, the month prompt and the error report, so the
                ' failure is shown instead of ending the program.
                Assert.Equal(2, dialogs.Shown.Count)
            End Using
        End Using
    End Sub

    ''' <summary>PCANC's cancel (CLS_Cancelaciones.CancelaCFDI): the PAC cancels the invoice, and the request is recorded with a CANC folio while the transaction holds the series.</summary>
    <Fact>
    Public Sub CancelaCfdiCancelsAtThePacAndRecordsTheCancellation()
        ' The total is 116 in June. AddCfdi gives the same UUID an entry whose status is
        ' "Cancelable sin aceptación".
        Dim uuid As String = AddInvoice("Junio", 116)
        project.AddCfdi(uuid, Project.Rfc, "XAXX010101000", 116, "Cancelable sin aceptación")
        ' These documents set production mode, the PAC with its login, and a certificate valid
        ' from ten days ago to twenty days ahead, so today falls inside its range.
        project.SetDocument("eFact_GeneralConfig", "CFDIEnProduccion", True, "PSECFDI", CInt(CLS_GeneralConfigInfo.ePSECFDI.InvoiceOne))
        project.SetDocument("eFact_ConfiguracionPAC", "PAC", "InvoiceOne", "UsuarioPAC", "cuenta", "PasswordPAC", "secreto")
        project.SetDocument("eFact_Certificates", "SerialNumber", "30001000000500003416", "ValidFrom", Today.AddDays(-10), "ValidTo", Today.AddDays(20), "Active", 1)
        Dim cfdi = New CLS_gMaestraSAT_BAL().GetCFDIByUUID(uuid)

        ' CancelaCFDI must return True for the CFDI read back by UUID, with folio "F-1" and the
        ' reason text.
        Assert.True(New CLS_Cancelaciones().CancelaCFDI(cfdi, "02", "", "F-1", "Error en el precio"))

        ' The UUID in the PAC log shows that the request reached the PAC.
        Assert.Contains(uuid, project.PacLog())
        Dim record = New CLS_FacturasCancelacion_BAL().GetCancelacionInfo(uuid)
        ' The record needs a single detail with serie CANC, and the ERP folio and reason must be
        ' stored as passed in.
        Assert.Equal({"CANC", "F-1", "Error en el precio"}, {record.Details.Single().FolioSerie_, record.FolioCancelacionERP, record.MotivoCancelacionERP})
    End Sub

End Class
