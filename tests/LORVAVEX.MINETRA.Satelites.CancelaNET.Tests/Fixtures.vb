Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer

''' <summary>A fresh project on which the table check (CHK) ran; CheckResult is its result or the message it failed with.</summary>
Public Class CheckedProject
    Inherits Project

    Public ReadOnly CheckResult As Object

    Public Sub New()
        Me.New(1)
    End Sub

    Friend Sub New(code As Integer)
        MyBase.New(code)
        Try
            CheckResult = New CLS_Cancelacion_CHK().ExecuteAssemblyBookStructure()
        Catch ex As Exception
            CheckResult = ex.Message
        End Try
    End Sub
End Class

''' <summary>
''' A fresh project with the books the cancellation jobs use, created by the same book structures
''' the table check installs, the receiver series (CANC, CONS, CONSREC) and the notification tables.
''' </summary>
Public Class BookedProject
    Inherits Project

    Public Sub New()
        Try
            CreateBooks()
        Catch
            Dispose()
            Throw
        End Try
    End Sub

    Private Sub CreateBooks()
        Dim books As New CLS_Book With {.ConnectionString = Book}
        For Each bookStructure In {New CLS_FacturasCancelacion_BAL().GetBookStructure("CancelaNet"), New CLS_ComprobantesACancelar_BAL().GetBookStructure("CancelaNet"),
                               New CLS_SerieBAL().GetSeriesBookStructure("CancelaNet"), New CLS_FoliosControlBAL().GetBookStructure("CancelaNet"),
                               New CLS_FoliosConsumidos_BAL().GetBookStructure("CancelaNet"), CLS_ConfiguracionPacBAL.GetBookStructure("CancelaNet"),
                               New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_GeneralConfigBAL().GetBookStructure("CancelaNet"),
                               New CLS_CompaniaBAL().GetCompanyInfoBookStructure("CancelaNet"), New CLS_CertificadoBAL().GetCertificateBookStructure("CancelaNet"),
                               New LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.BusinessLayer.DBS.CLS_BookStructure_FielTemporal_BAL().GetBookStructure("CancelaNet")}
            books.CreateBook(bookStructure)
        Next
        Call New CLS_CertificadoBAL().AlterTableCertificateTable()
        CLS_CancelacionCFDI.VerifySeriesCancelacionRecibidas()
        CLS_CancelacionCFDI.VerifyMailTemplate()
        Call New CLS_Notifications_BAL().verifyDefaultNotifications()
    End Sub
End Class
