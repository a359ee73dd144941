Imports CancelaNETWinForms.Classes
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports Xunit

''' <summary>
''' The command line "login password KEY [params...]" as CancelaNET.exe hands it to 012's
''' CLS_Execute.ExecuteOption, on a fresh project; every message box is answered by Dialogs.
''' </summary>
Public Class ExecuteOptionTests

    Private Const Proveedor As String = "PRO010101BBB"

    Private Shared Function Run(project As Project, commandLine As String) As String
        Return CStr(New CLS_Execute().ExecuteOption(Nothing, commandLine, project.Folder))
    End Function

    <Fact>
    Public Sub AWrongPasswordIsRefusedAndAGoodOneRunsTheKey()
        Using project As New Project(), dialogs As New Dialogs()
            Dim refused As String = Run(project, $"{Project.User} otra-clave CCFD")
            Assert.Equal("El usuario especificado no existe, favor de verificar los datos.", refused)
            Assert.Empty(dialogs.Shown)

            Dim ran As String = Run(project, $"{Project.User} {Project.Password} CCFD")
            Assert.Equal(String.Empty, ran)
            Assert.Contains("Parámetros requeridos: [RfcEmisor] [RfcReceptor] [Total] [UUID]", dialogs.All)
        End Using
    End Sub

    <Fact>
    Public Sub AnUnknownKeyIsReported()
        Using project As New Project(), dialogs As New Dialogs()
            Assert.Equal(String.Empty, Run(project, $"{Project.User} {Project.Password} NOEXISTE"))
            Assert.Contains("No existe la opción: NOEXISTE", dialogs.All)
        End Using
    End Sub

    <Fact>
    Public Sub CcfdReportsTheSatStatusOfAKnownUuid()
        Using project As New Project(), dialogs As New Dialogs()
            Dim uuid As String = Guid.NewGuid().ToString().ToUpperInvariant()
            project.AddCfdi(uuid, Proveedor, Project.Rfc, 580.0, "Cancelable sin aceptación")

            Run(project, $"{Project.User} {Project.Password} CCFD {Proveedor} {Project.Rfc} 580 {uuid}")

            Assert.Contains("UUID: " & uuid, dialogs.All)
            Assert.Contains("Estado: Vigente", dialogs.All)
            Assert.Contains("EsCancelable: Cancelable sin aceptación", dialogs.All)
        End Using
    End Sub

    <Fact>
    Public Sub AcptAcceptsAPendingSupplierRequestAndRefusesOneNotPending()
        Using project As New BookedProject(), dialogs As New Dialogs(DialogResult.Yes)
            Call New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_GeneralConfigBAL().Save(
                New CLS_GeneralConfigInfo With {.CFDIEnProduccion = True, .PSECFDI = CLS_GeneralConfigInfo.ePSECFDI.InvoiceOne})
            MOD_General.gGeneralConfig = Nothing
            Functions.InsertinBook(CLS_CompaniaBAL.BookName, New List(Of CLS_FieldValues) From {New CLS_FieldValues("Rfc", Project.Rfc), New CLS_FieldValues("RazonSocial", "Receptor")}, Nothing, project.Book)
            Functions.InsertinBook(CLS_ConfiguracionPacBAL.BookName, New List(Of CLS_FieldValues) From {
                New CLS_FieldValues("PAC", "InvoiceOne"), New CLS_FieldValues("UsuarioPAC", "cuenta"), New CLS_FieldValues("PasswordPAC", "secreto")}, Nothing, project.Book)
            Functions.InsertinBook(CLS_FoliosControlBAL.BookName, New List(Of CLS_FieldValues) From {New CLS_FieldValues("FoliosComprados", 10)}, Nothing, project.Book)
            ' The supplier asks its PAC to cancel a CFDI it issued to us; the request reaches our pending list.
            Dim uuid As String = Guid.NewGuid().ToString().ToUpperInvariant()
            project.AddCfdi(uuid, Proveedor, Project.Rfc, 1160.0, "Cancelable con aceptación")
            Call New CFDLib.Bussines.FacturaHandler().InvoiceOneCancelaCFDI(True, "proveedor", "clave", Proveedor, Project.Rfc, 1160.0, uuid, Nothing, "", "02", "")
            Call New CLS_CancelacionCFDI().ConsultarRespuestasPendientesAProveedores(New List(Of String), True)
            ' ACPT answers a request once its data source has completed it with the CFDI's issuer.
            Dim request = New CLS_FacturasCancelacion_BAL().GetCancelacionInfo(uuid)
            request.RFCEmisor = Proveedor
            Call New CLS_FacturasCancelacion_BAL().Save(request)

            Run(project, $"{Project.User} {Project.Password} ACPT {uuid} 0")

            Assert.Contains("ACEPTAR la cancelación del comprobante", dialogs.All)
            Assert.Contains("Respuesta enviada correctamente.", dialogs.All)
            Assert.Equal(CLS_ComprobanteInfo.eEstatusCancelacion.AceptacionCancelacion, New CLS_FacturasCancelacion_BAL().GetCancelacionInfo(uuid).EstatusCancelacion)

            dialogs.Shown.Clear()
            Run(project, $"{Project.User} {Project.Password} ACPT {uuid} 0")

            Assert.Equal({"No se puede responder la solicitud. El comprobante no se encuentra en proceso de cancelación."}, dialogs.Shown.ToArray())
        End Using
    End Sub

End Class
