Imports System.IO
Imports System.Net
Imports System.Text
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer

''' <summary>
''' The SAT/PAC stand-in (started here on 127.0.0.1 unless CANCELANET_SATPAC_PORT names a running
''' one) and a book database on the SQL Server stand-in (CANCELANET_SQL_PORT/USER/PASSWORD) with
''' the Facturak books created through the program's own book code.
''' </summary>
Public Class Stands
    Implements IDisposable

    ''' <summary>
    ''' Nothing when CANCELANET_SATPAC_PORT names a running service; only a process started here is
    ''' killed on Dispose.
    ''' </summary>
    Private ReadOnly server As Process
    Public ReadOnly SatPac As String

    Public Sub New()
        Dim port As String = Environment.GetEnvironmentVariable("CANCELANET_SATPAC_PORT")
        If String.IsNullOrEmpty(port) Then
            ' Fixed port 18087; the script is reached by going four folders up from the test
            ' binaries.
            port = "18087"
            Dim script As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs", "SatPac", "satpac.py"))
            server = Process.Start(New ProcessStartInfo("python3", String.Format("""{0}"" --port {1}", script, port)) With {.UseShellExecute = False})
        End If
        SatPac = "http://127.0.0.1:" & port
        ' These variables point the SAT status and PAC URLs at the local service; the production
        ' and test PAC URLs are the same.
        Environment.SetEnvironmentVariable("SatCfdiStatusUrl", SatPac & "/ConsultaCFDIService.svc")
        Environment.SetEnvironmentVariable("PacServiceUrl", SatPac & "/pac")
        Environment.SetEnvironmentVariable("PacTestServiceUrl", SatPac & "/pac")
        ' The POST to /admin/reset doubles as a readiness probe. A WebException, such as a refusal
        ' while python starts, waits 100 ms and retries up to 50 times (about 5 s); after that the
        ' loop ends silently.
        For i As Integer = 1 To 50
            Try
                Post("/admin/reset", "{}")
                Exit For
            Catch ex As WebException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    Public Function Post(path As String, json As String) As String
        Using client As New WebClient() With {.Encoding = Encoding.UTF8}
            Return client.UploadString(SatPac & path, json)
        End Using
    End Function

    ''' <summary>A CFDI SAT knows.</summary>
    Public Sub AddCfdi(uuid As String, emisor As String, receptor As String, total As Double, esCancelable As String)
        Post("/admin/cfdi", String.Format(Globalization.CultureInfo.InvariantCulture,
             "{{""uuid"":""{0}"",""rfcEmisor"":""{1}"",""rfcReceptor"":""{2}"",""total"":{3},""esCancelable"":""{4}""}}", uuid, emisor, receptor, total, esCancelable))
    End Sub

    ''' <summary>How many PAC operations of the kind the stand-in received.</summary>
    Public Function PacCalls(op As String) As Integer
        ' Counts occurrences of the exact text "op": "<op>", with one space after the colon, by
        ' splitting the log on it. Two matches give 3 pieces, so 3 − 1 = 2.
        Using client As New WebClient() With {.Encoding = Encoding.UTF8}
            Dim log As String = client.DownloadString(SatPac & "/admin/log")
            Return log.Split({"""op"": """ & op & """"}, StringSplitOptions.None).Length - 1
        End Using
    End Function

    ''' <summary>
    ''' A fresh book database: the Facturak books, the company (RFC Receptor), the PAC account,
    ''' the series CANC/CONS/CONSREC, the general configuration and the folios bought.
    ''' </summary>
    Public Shared Sub NewProject(rfc As String, enProduccion As Boolean, foliosComprados As Integer)
        ' Every test shares the fixed catalog "eBook", which is why each book's tables are emptied
        ' below.
        Dim cs As String = String.Format("Data Source=127.0.0.1,{0};Initial Catalog=eBook;User ID={1};Password={2}",
            Environment.GetEnvironmentVariable("CANCELANET_SQL_PORT"), Environment.GetEnvironmentVariable("CANCELANET_SQL_USER"),
            Environment.GetEnvironmentVariable("CANCELANET_SQL_PASSWORD"))
        ' The program's book code reads this global, so it must point at this catalog before any
        ' BAL is used.
        LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString = cs
        Dim books As New CLS_Book With {.ConnectionString = cs}
        For Each book In {New CLS_FacturasCancelacion_BAL().GetBookStructure("Facturak"), New CLS_SerieBAL().GetSeriesBookStructure("Facturak"),
                          New CLS_FoliosControlBAL().GetBookStructure("Facturak"), New CLS_FoliosConsumidos_BAL().GetBookStructure("Facturak"),
                          CLS_ConfiguracionPacBAL.GetBookStructure("Facturak"), New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_GeneralConfigBAL().GetBookStructure("Facturak"),
                          New CLS_CompaniaBAL().GetCompanyInfoBookStructure("Facturak")}
            books.CreateBook(book)
            ' Header and detail tables are both emptied; a book with no detail table has an empty
            ' name and is skipped.
            For Each table In {books.GetBook(book.BookInfo.Name).HeaderTableName, books.GetBook(book.BookInfo.Name).DetailTableName}
                If Not String.IsNullOrEmpty(table) Then LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("DELETE FROM [" & table & "]", cs)
            Next
        Next
        ' Production flag and InvoiceOne PSE are saved; the cached general configuration is
        ' cleared right after so the next read sees these values.
        Dim general As New CLS_GeneralConfigInfo With {.CFDIEnProduccion = enProduccion, .PSECFDI = CLS_GeneralConfigInfo.ePSECFDI.InvoiceOne}
        Call New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_GeneralConfigBAL With {.ConnectionString = cs}.Save(general)
        LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig = Nothing
        ' Single rows for company (with this RFC), PAC account and folios bought; FoliosComprados
        ' 0 leaves no folio to consume.
        Functions.InsertinBook(CLS_CompaniaBAL.BookName, New List(Of CLS_FieldValues) From {New CLS_FieldValues("Rfc", rfc), New CLS_FieldValues("RazonSocial", "Receptor")}, Nothing, cs)
        Functions.InsertinBook(CLS_ConfiguracionPacBAL.BookName, New List(Of CLS_FieldValues) From {
            New CLS_FieldValues("PAC", "InvoiceOne"), New CLS_FieldValues("UsuarioPAC", "cuenta"), New CLS_FieldValues("PasswordPAC", "secreto")}, Nothing, cs)
        Functions.InsertinBook(CLS_FoliosControlBAL.BookName, New List(Of CLS_FieldValues) From {New CLS_FieldValues("FoliosComprados", foliosComprados)}, Nothing, cs)
        ' Creates the receiver cancellation series used for answers, e.g. CONSREC.
        CLS_CancelacionCFDI.VerifySeriesCancelacionRecibidas()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If server IsNot Nothing AndAlso Not server.HasExited Then server.Kill()
    End Sub

End Class
