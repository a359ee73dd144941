Imports System.IO
Imports System.Reflection
Imports CancelaNETWinForms.Forms
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.Facturak
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites
Imports Xunit

''' <summary>The jobs of 007's screens, driven through the screens as the option keys open them.</summary>
Public Class CancelaNETFormsTests
    Implements IClassFixture(Of BookedProject)

    Private ReadOnly project As BookedProject

    Public Sub New(project As BookedProject)
        Me.project = project
        project.Activate()
    End Sub

    ''' <summary>A designer control or ribbon item of a form (they are Friend), by name.</summary>
    Friend Shared Function Item(Of T)(form As Form, name As String) As T
        Return CType(form.GetType().GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(form), T)
    End Function

    Private Shared Sub Click(form As Form, barItem As String)
        Item(Of DevExpress.XtraBars.BarItem)(form, barItem).PerformClick()
    End Sub

    ''' <summary>The table a background load binds to the grid, waited for up to 30 seconds while the form runs.</summary>
    Friend Shared Function LoadedTable(grid As DevExpress.XtraGrid.GridControl, dialogs As Dialogs) As DataTable
        Dim table As DataTable = Nothing
        Dim until As Date = Now.AddSeconds(30)
        While Now < until AndAlso (table Is Nothing OrElse table.Rows.Count = 0)
            Application.DoEvents()
            Threading.Thread.Sleep(20)
            table = TryCast(grid.DataSource, DataTable)
        End While
        Assert.True(table IsNot Nothing, dialogs.All)
        Return table
    End Function

    ''' <summary>Key A / xCNC140010: the PAC, CFD version and production mode are stored; only version index 5 (4.0) is accepted.</summary>
    <Fact>
    Public Sub CancellationConfigFormSavesThePacSettingsAndRefusesAnotherCfdVersion()
        Using dialogs As New Dialogs(DialogResult.OK)
            Using form As New CancellationConfigForm()
                form.Show()
                Item(Of DevExpress.XtraEditors.ComboBoxEdit)(form, "PSECFDIComboBoxEdit").SelectedIndex = CInt(CLS_GeneralConfigInfo.ePSECFDI.WebSiempre)
                Item(Of DevExpress.XtraEditors.CheckEdit)(form, "EnProduccionCheckEdit").Checked = True
                Item(Of DevExpress.XtraEditors.ComboBoxEdit)(form, "VersionCFDComboBoxEdit").SelectedIndex = 3
                Click(form, "GuardarBarButtonItem")
                Assert.Contains("Version_4_0_CFDI_PAC_2022", dialogs.All)
                Assert.Equal(0, New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_GeneralConfigBAL().LoadGeneralConfiguracion().Id)

                Item(Of DevExpress.XtraEditors.ComboBoxEdit)(form, "VersionCFDComboBoxEdit").SelectedIndex = 5
                Click(form, "GuardarBarButtonItem")
                Assert.Contains("Configuración guardada correctamente.", dialogs.All)
            End Using
        End Using
        Dim saved = New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_GeneralConfigBAL().LoadGeneralConfiguracion()
        Assert.Equal(CLS_GeneralConfigInfo.eCFDVersion.Version_4_0_CFDI_PAC_2022, saved.CFDVersion)
        Assert.Equal(CLS_GeneralConfigInfo.ePSECFDI.WebSiempre, saved.PSECFDIconsultas)
        Assert.True(saved.CFDIEnProduccion)
    End Sub

    ''' <summary>CFGA / xCNC100120: no settings file is written without the administrator's e-mail; with it, the settings are saved.</summary>
    <Fact>
    Public Sub CancelacionConfigFormNeedsTheAdministratorEmailToSave()
        Dim fileName As String = "CancelacionConfig_1.xml"
        File.Delete(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, fileName))
        Using dialogs As New Dialogs(DialogResult.OK)
            Using form As New CancelacionConfigForm()
                form.Show()
                Item(Of DevExpress.XtraEditors.TextEdit)(form, "AdminEmailTextEdit").Text = ""
                Item(Of DevExpress.XtraEditors.SpinEdit)(form, "AttempsSpinEdit").Value = 7
                Click(form, "GuardarBarButtonItem")
                Assert.Contains("El correo del administrador es obligatorio.", dialogs.All)
                Assert.NotEqual(7, CLS_CancelacionConfig_Info.LoadFromFile(fileName).GeneralConfig.Attemps)

                Item(Of DevExpress.XtraEditors.TextEdit)(form, "AdminEmailTextEdit").Text = "admin@correo.example"
                Click(form, "GuardarBarButtonItem")
            End Using
        End Using
        Dim saved = CLS_CancelacionConfig_Info.LoadFromFile(fileName).GeneralConfig
        Assert.Equal("admin@correo.example", saved.AdminEmail)
        Assert.Equal(7, saved.Attemps)
    End Sub

    ''' <summary>PCAN 0 / CancelacionForm: the requests still in process of that type load into the grid; answered ones stay out.</summary>
    <Fact>
    Public Sub PendingListPcanLoadsThePendingRequestsIntoItsGrid()
        project.SetDocument("eFact_CompanyInfo", "Rfc", Project.Rfc, "RazonSocial", "Empresa de pruebas")
        Dim tipo = Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.EntregaLibre
        Dim bal As New Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL()
        Dim pending As New List(Of String)
        For i = 1 To 3
            Dim uuid As String = Guid.NewGuid().ToString().ToUpperInvariant()
            Dim estatus = If(i < 3, Facturak.CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso, Facturak.CLS_ComprobanteInfo.eEstatusCancelacion.Cancelado)
            bal.Save(New Facturak.EntityObjects.CLS_FacturasCancelacion_Info With {.UUID = uuid, .Tipo = tipo, .RFCEmisor = Project.Rfc,
                     .RFCReceptor = "XAXX010101000", .FechaEmision = Today, .FechaSolicitud = Now, .Total = 100 * i, .EstatusCancelacion = estatus})
            If i < 3 Then pending.Add(uuid)
        Next
        Dim table As DataTable = Nothing
        Using dialogs As New Dialogs(DialogResult.OK)
            Using form As New CancelacionForm With {.TipoPendiente = tipo}
                form.Show()
                table = LoadedTable(Item(Of DevExpress.XtraGrid.GridControl)(form, "FacturasGridControl"), dialogs)
            End Using
        End Using
        Assert.Equal(pending.OrderBy(Function(u) u), table.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("UUID"))).OrderBy(Function(u) u))
    End Sub

End Class
