Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports Xunit

''' <summary>
''' xUnit creates a single Stands for every class in the "SatPac" collection and disposes it after
''' the last test; collection members also run one at a time.
''' </summary>
<CollectionDefinition("SatPac")>
Public Class SatPacCollection
    Implements ICollectionFixture(Of Stands)
End Class

''' <summary>
''' Joining the collection is what lets xUnit pass the shared Stands to the constructor.
''' </summary>
<Collection("SatPac")>
Public Class CancellationJobTests

    ''' <summary>
    ''' Tests call NewProject with one of these two RFCs as the company, which decides whether the
    ''' project is the receiver or the issuer of the CFDI.
    ''' </summary>
    Private Const Receptor As String = "REC010101AAA"
    Private Const Proveedor As String = "PRO010101BBB"
    Private ReadOnly stands As Stands

    Public Sub New(stands As Stands)
        Me.stands = stands
    End Sub

    ''' <summary>A supplier asks its PAC to cancel a CFDI it issued to us; the request waits for our answer.</summary>
    Private Function SupplierRequest() As String
        Dim uuid As String = Guid.NewGuid().ToString().ToUpperInvariant()
        stands.AddCfdi(uuid, Proveedor, Receptor, 1160.0, "Cancelable con aceptación")
        Call New CFDLib.Bussines.FacturaHandler().InvoiceOneCancelaCFDI(True, "proveedor", "clave", Proveedor, Receptor, 1160.0, uuid, Nothing, "", "02", "")
        Return uuid
    End Function

    <Fact>
    Public Sub GetCfdiStatusReturnsTheStoredStatusOrNotFound()
        Dim uuid As String = Guid.NewGuid().ToString().ToUpperInvariant()
        stands.AddCfdi(uuid, Proveedor, Receptor, 250.5, "Cancelable sin aceptación")

        Dim known As CLS_CfdiStatusInfo = CLS_ComprobanteBAL.GetCfdiStatus(Proveedor, Receptor, 250.5, uuid)
        ' A random GUID the service was never given exercises the not-found branch.
        Dim unknown As CLS_CfdiStatusInfo = CLS_ComprobanteBAL.GetCfdiStatus(Proveedor, Receptor, 250.5, Guid.NewGuid().ToString())

        Assert.Equal("Vigente", known.Estado)
        Assert.Equal(CLS_ComprobanteInfo.eEsCancelable.Cancelable_sin_aceptaci_n, CLS_CancelacionCFDI.GetEnumEsCancelable(known.EsCancelable))
        Assert.StartsWith("S", known.CodigoEstatus)
        Assert.Equal("No Encontrado", unknown.Estado)
        Assert.StartsWith("N - 602", unknown.CodigoEstatus)
    End Sub

    <Fact>
    Public Sub AcceptingAPendingRequestMarksItAcceptedAtThePacAndInTheBook()
        ' Receiver project in production with 10 folios. NewProject also creates the CONSREC
        ' series that the answer's detail is checked against.
        Stands.NewProject(Receptor, True, 10)
        Dim uuid As String = SupplierRequest()
        Dim cancelacion As New CLS_CancelacionCFDI
        ' The pending request has to be pulled into the book first; LastConsultedUUIDs shows what
        ' that pull returned.
        cancelacion.ConsultarRespuestasPendientesAProveedores(New List(Of String), True)
        Assert.Contains(uuid, cancelacion.LastConsultedUUIDs)

        cancelacion.AceptarCancelacion(uuid, "")

        Dim request As CLS_FacturasCancelacion_Info = New CLS_FacturasCancelacion_BAL().GetCancelacionInfo(uuid)
        Assert.Equal(CLS_ComprobanteInfo.eEstatusCancelacion.AceptacionCancelacion, request.EstatusCancelacion)
        Assert.Equal("CONSREC", request.Details.Single().FolioSerie_)
        ' The SAT status must show Cancelado, proving the acceptance reached the PAC and not only
        ' the book.
        Dim sat As CLS_CfdiStatusInfo = CLS_ComprobanteBAL.GetCfdiStatus(Proveedor, Receptor, 1160.0, uuid)
        Assert.Equal("Cancelado", sat.Estado)
        Assert.Equal(CLS_ComprobanteInfo.eEstatusCancelacion.CanceladoConAceptacion, CLS_CancelacionCFDI.GetEnumEstatusCancelacion(sat.EstatusCancelacion))
    End Sub

    <Fact>
    Public Sub InTestModeTheAnswerIsNotSentToThePac()
        Stands.NewProject(Receptor, True, 10)
        Dim uuid As String = SupplierRequest()
        Call New CLS_CancelacionCFDI().ConsultarRespuestasPendientesAProveedores(New List(Of String), True)
        ' Switched to test mode only after the request has been pulled in production, so just the
        ' answer step runs in test mode.
        Dim general = New CLS_GeneralConfigBAL().LoadGeneralConfiguracion()
        general.CFDIEnProduccion = False
        Call New CLS_GeneralConfigBAL().Save(general)
        ' The "respond" count is taken before the attempt, so equality afterwards means no answer
        ' call was made.
        Dim answersBefore As Integer = stands.PacCalls("respond")

        Dim ex = Assert.ThrowsAny(Of Exception)(Sub() Call New CLS_CancelacionCFDI().AceptarCancelacion(uuid, ""))

        Assert.Contains("Modo Prueba", ex.Message)
        Assert.Equal(answersBefore, stands.PacCalls("respond"))
        Assert.Equal(CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso, New CLS_FacturasCancelacion_BAL().GetCancelacionInfo(uuid).EstatusCancelacion)
    End Sub

    <Fact>
    Public Sub WithNoFoliosLeftTheAnswerIsRefused()
        ' Zero folios bought, so answering must fail before anything is sent, with no folio
        ' consumed and the status left at EnProceso.
        Stands.NewProject(Receptor, True, 0)
        Dim uuid As String = SupplierRequest()
        Call New CLS_CancelacionCFDI().ConsultarRespuestasPendientesAProveedores(New List(Of String), True)
        Dim answersBefore As Integer = stands.PacCalls("respond")

        Dim ex = Assert.ThrowsAny(Of Exception)(Sub() Call New CLS_CancelacionCFDI().RechazarCancelacion(uuid, "No procede"))

        Assert.Contains("No hay folios disponibles", ex.Message)
        Assert.Equal(answersBefore, stands.PacCalls("respond"))
        Assert.Equal(0.0, New CLS_FoliosControlBAL().GetFoliosControl().FolioConsumidos)
        Assert.Equal(CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso, New CLS_FacturasCancelacion_BAL().GetCancelacionInfo(uuid).EstatusCancelacion)
    End Sub

    <Fact>
    Public Sub PendingListHoldsOnlyTheOpenRequestsOfTheTypeAsked()
        Stands.NewProject(Receptor, True, 10)
        Dim bal As New CLS_FacturasCancelacion_BAL
        ' Three rows differ only in type or status, so the filter on both is checked: one open
        ' received, one answered received, one open issued.
        bal.Save(New CLS_FacturasCancelacion_Info With {.UUID = "A-OPEN-RECEIVED", .Tipo = CLS_FacturasCancelacion_Info.eTipoCancelacion.Recibidas, .EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso})
        bal.Save(New CLS_FacturasCancelacion_Info With {.UUID = "B-ANSWERED-RECEIVED", .Tipo = CLS_FacturasCancelacion_Info.eTipoCancelacion.Recibidas, .EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.AceptacionCancelacion})
        bal.Save(New CLS_FacturasCancelacion_Info With {.UUID = "C-OPEN-ISSUED", .Tipo = CLS_FacturasCancelacion_Info.eTipoCancelacion.Emitidas, .EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso})

        Dim pending As DataTable = bal.GetCancelacionesPendientes(CLS_FacturasCancelacion_Info.eTipoCancelacion.Recibidas, True)

        Assert.Equal({"A-OPEN-RECEIVED"}, pending.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("UUID"))).ToArray())
    End Sub

    <Fact>
    Public Sub TheClientsAnswerIsReadFromSatIntoTheBookAndItsHistory()
        ' Here the company is the issuer, so the row is saved as Emitidas and the pull is of the
        ' client's answer.
        Stands.NewProject(Proveedor, True, 10)
        Dim uuid As String = SupplierRequest()
        Dim bal As New CLS_FacturasCancelacion_BAL
        bal.Save(New CLS_FacturasCancelacion_Info With {.UUID = uuid, .Tipo = CLS_FacturasCancelacion_Info.eTipoCancelacion.Emitidas, .RFCEmisor = Proveedor,
                 .RFCReceptor = Receptor, .Total = 1160.0, .FechaSolicitud = Date.Now, .EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso})
        Dim cancelacion As New CLS_CancelacionCFDI
        cancelacion.ConsultarRespuestasPendientesDeClientes(0, New List(Of String), Nothing, True)
        ' Before the client answers, the pull reports no UUID.
        Assert.Empty(cancelacion.LastConsultedUUIDs)
        ' The client rejects at its PAC.
        Call New CFDLib.Bussines.FacturaHandler().AceptarRechazarCancelacion("InvoiceOne", True, "cliente", "clave", Receptor, uuid, False)

        cancelacion.ConsultarRespuestasPendientesDeClientes(0, New List(Of String), Nothing, True)

        Dim request As CLS_FacturasCancelacion_Info = bal.GetCancelacionInfo(uuid)
        Assert.Equal({uuid}, cancelacion.LastConsultedUUIDs.ToArray())
        Assert.Equal(CLS_ComprobanteInfo.eEstatusCancelacion.SolicitudRechazada, request.EstatusCancelacion)
        ' Two details: the history of the request and of the rejection read from SAT.
        Assert.Equal(2, request.Details.Count)
    End Sub

    <Fact>
    Public Sub AutoCompleteLeavesARequestOnlyThePacKnewAsItIsWhenThereIsNoReceivedCfdiBook()
        ' Only the PAC knows this request. With no received-CFDI book, autocomplete has nothing to
        ' copy, so the pulled RFC stays and Total stays 0.
        Stands.NewProject(Receptor, True, 10)
        Dim uuid As String = SupplierRequest()
        Call New CLS_CancelacionCFDI().ConsultarRespuestasPendientesAProveedores(New List(Of String), True)

        Call New CLS_CancelacionCFDI().AutoCompletarInformacionComprobantes()

        Dim request As CLS_FacturasCancelacion_Info = New CLS_FacturasCancelacion_BAL().GetCancelacionInfo(uuid)
        Assert.Equal(Receptor, request.RFCReceptor)
        Assert.Equal(0.0, request.Total)
    End Sub

End Class
