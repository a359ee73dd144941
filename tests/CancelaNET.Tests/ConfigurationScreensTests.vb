Imports CancelaNETWinForms.Classes
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CertificatesSAT.WinForms.Forms
Imports LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms
Imports Xunit

''' <summary>Options E, F and J: the company, CSD and FIEL screens, on a project with the table check's books.</summary>
Public Class ConfigurationScreensTests
    Implements IClassFixture(Of BookedProject)

    ''' <summary>
    ''' The fixture is made once for this class by xUnit, so all three screens share one project.
    ''' </summary>
    Private ReadOnly project As BookedProject

    Public Sub New(project As BookedProject)
        Me.project = project
        ' Run before each test, since xUnit builds a new instance of the class for every test.
        project.Activate()
    End Sub

    ''' <summary>F / xFEC230011: a wrong password is refused; the CSD is stored, listed, and Delete takes it off the active list.</summary>
    <Fact>
    Public Sub CertificateScreenStoresACsdAndDeleteTakesItOffTheActiveList()
        ' Valid from ten days ago for four years, so GetCertificadoActivo(Today) finds it once
        ' stored.
        Dim files = TestCertificates.MakeCertificate("30001000000500003417", Today.AddDays(-10), Today.AddYears(4), "12345678a")
        Using dialogs As New Dialogs(DialogResult.OK), form As New xFEC230011()
            form.Show()
            form.CerTextBox.Text = files.Cer
            form.KeyTextBox.Text = files.Key
            ' The wrong password is tried first; it must be refused and leave the grid empty.
            form.PasswordTextBox.Text = "otra-clave"
            form.SaveButton.PerformClick()
            Assert.Contains("Contraseña incorrecta", dialogs.All)
            Assert.Equal(0, form.Grid.Rows.Count)

            form.PasswordTextBox.Text = "12345678a"
            form.SaveButton.PerformClick()
            Assert.Equal("30001000000500003417", form.Grid.Rows.Cast(Of DataGridViewRow).Single().Cells("SerialNumber").Value)
            Assert.Equal("30001000000500003417", New CLS_Certificate_BAL().GetCertificadoActivo(Today).SerialNumber)
            ' The encrypted key is stored as the extraction wrote it, byte for byte.
            Assert.Equal(IO.File.ReadAllBytes(IO.Path.Combine(IO.Path.GetTempPath(), "keyconf_30001000000500003417.fkey")),
                         New LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.DataLayer.CLS_Certificate_DAL().GetCertificadoFileFromDb(New CLS_Certificate_BAL().GetCertificadoActivo(Today)))

            ' Setting the current cell on row 0 picks the CSD that Delete acts on.
            form.Grid.CurrentCell = form.Grid.Rows(0).Cells("SerialNumber")
            form.DeleteButton.PerformClick()
            Assert.Equal(0, form.Grid.Rows.Count)
        End Using
        ' Checked after the form is closed, so the removal has reached storage and not just the
        ' grid.
        Assert.Equal(0, New CLS_Certificate_BAL().GetCertificadosTable().Rows.Count)
        Assert.Null(New CLS_Certificate_BAL().GetCertificadoActivo(Today))
    End Sub

    ''' <summary>J / xCSC100010: under es-MX the FIEL is stored with its files and reads back with its validity dates.</summary>
    <Fact>
    Public Sub FielScreenStoresTheFielAndItReadsBackWithItsDates()
        ' Whole-second times, so exact equality after reading back needs storage to keep the time
        ' to the second.
        Dim validFrom As New Date(2025, 3, 4, 20, 35, 36)
        Dim validTo As New Date(2029, 3, 4, 20, 35, 36)
        Dim files = TestCertificates.MakeCertificate("00001000000700000009", validFrom, validTo, "clave-fiel")
        Using dialogs As New Dialogs(DialogResult.OK), form As New xCSC100010()
            form.Show()
            form.CerTextBox.Text = files.Cer
            form.KeyTextBox.Text = files.Key
            form.PasswordTextBox.Text = "clave-fiel"
            form.RfcTextBox.Text = Project.Rfc
            form.SaveButton.PerformClick()
            ' An empty string means the save showed no message at all.
            Assert.Equal("", dialogs.All)
            Assert.Equal(Project.Rfc, form.Grid.Rows.Cast(Of DataGridViewRow).Single().Cells("RFC").Value)
        End Using

        Dim fiel = New CLS_FielTemporal_BAL().GetFIELInfo()
        Assert.Equal(Project.Rfc, fiel.RFC)
        Assert.Equal(validFrom, fiel.ValidoDe)
        Assert.Equal(validTo, fiel.ValidoHasta)
        Dim bookId = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Book().GetId("Aud_FielTemporal")
        ' The key file's bytes must equal the attachment stored under RutaKey on the FIEL
        ' document.
        Assert.Equal(IO.File.ReadAllBytes(files.Key), New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_FileFieldAttachmentBAL().GetFileData(bookId, "E", fiel.Id, "RutaKey"))
    End Sub

    ''' <summary>E / xEBC110014 as PerformCompanyConfig opens it: the first save creates the company document, the second updates it.</summary>
    <Fact>
    Public Sub CompanyScreenCreatesTheDocumentOnTheFirstSaveAndUpdatesItOnTheSecond()
        ' SaveCompany returns the messages shown during the save, and "" means none.
        Assert.Equal("", SaveCompany(Project.Rfc, "Empresa primera"))
        Assert.Equal("Empresa primera", New CLS_CompaniaBAL().GetCompaniaInfo().RazonSocial)

        Assert.Equal("", SaveCompany(Project.Rfc, "Empresa segunda"))
        Dim company = New CLS_CompaniaBAL().GetCompaniaInfo()
        Assert.Equal(Project.Rfc, company.Rfc)
        Assert.Equal("Empresa segunda", company.RazonSocial)
        ' Two saves must leave a single company document.
        Assert.Equal(1, project.Query("SELECT NUM_DOC FROM eFact_CompanyInfo").Rows.Count)
    End Sub

    ''' <summary>Runs option E and, in the screen it opens, enters the RFC and name and saves; returns the messages shown.</summary>
    Private Function SaveCompany(rfc As String, name As String) As String
        Dim shown As String = Nothing
        ' The screen is driven from a timer tick because the ExecuteOption call does not return
        ' while the screen is open; the ticks run on the UI thread meanwhile.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   Dim form = Application.OpenForms.OfType(Of LORVAVEX.MINETRA.WinForms.eBook.xEBC110014)().FirstOrDefault()
                                   ' Until the screen is open and visible, the tick does nothing
                                   ' and the next tick tries again.
                                   If form Is Nothing OrElse Not form.Visible Then Return
                                   ' The timer stops before the screen is touched, so no second
                                   ' tick re-enters while Guardar's dialogs pump messages.
                                   timer.Stop()
                                   For Each row As DataGridViewRow In form.Controls.OfType(Of DataGridView)().Single().Rows
                                       ' Field names are compared upper-cased, so their casing in
                                       ' the grid does not matter.
                                       Select Case CStr(row.Cells("Campo").Value).ToUpper()
                                           Case "RFC" : row.Cells("Valor").Value = rfc
                                           Case "RAZONSOCIAL" : row.Cells("Valor").Value = name
                                       End Select
                                   Next
                                   Using dialogs As New Dialogs(DialogResult.OK)
                                       ' The save button is found by its Guardar text; Single
                                       ' fails if there is not exactly one.
                                       form.Controls.OfType(Of ToolStrip)().Single().Items.OfType(Of ToolStripButton)().Single(Function(b) b.Text = "Guardar").PerformClick()
                                       shown = dialogs.All
                                   End Using
                                   ' Closing the screen lets ExecuteOption return.
                                   form.Close()
                               End Sub
        timer.Start()
        ' The argument string is the user, the password and option E, and the project folder is
        ' passed as well.
        Call New CLS_Execute().ExecuteOption(Nothing, $"{Project.User} {Project.Password} E", project.Folder)
        timer.Dispose()
        ' Nothing comes back if the screen never opened, which fails the caller's check for "".
        Return shown
    End Function

End Class
