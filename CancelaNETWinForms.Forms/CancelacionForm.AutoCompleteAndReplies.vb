' Fills in missing receipt details for pending cancellations, answers selected cancellations and
' notifies suppliers, launches an external UUID download tool, refreshes the pending-cancellation
' grid and runs an interactive SAT portal login. Receipts that the configured source cannot
' resolve are gathered as comma-separated UUIDs in the shared EnviarUUID field.
' AutoCompletarInformacionComprobantes then queues that list in ProjectandUUIDs under Project, and
' EnviarUUIDAuditaNEt clears it when it launches. RespuestaMultiple reports its work through
' Callback events: SHOWLOADING, a PROGRESS and an UPDATEROW or SETROWMESSAGE for each row,
' FINISHED or ERROR, and HIDELOADING from Finally. ActualizarTabla runs the autocomplete before
' reloading pending rows, then rebuilds LoadedUUIDsDictionary from the bound grid table.
Imports CancelaNETWinForms.Forms.Classes
Imports CancelaNETWinForms.Forms.SATProcess

Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base

Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.Business
Imports LORVAVEX.MINETRA.Satelites.Facturak.Entity
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info
Imports LORVAVEX.PROCNASA
Imports System.Threading
Imports AuditaNET.Classes
Imports System.IO

Partial Public Class CancelacionForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    ''' <summary>
    ''' Fetches cancellations that are still in process and have no issuer RFC, then looks each UUID
    ''' up in the store chosen by the upper-cased DataSource: AUDITANET or SAT, GUARDATA, or
    ''' VALIDANET. A match copies type, date, RFCs, folio, series, total and names onto the record
    ''' and saves it. A miss appends the UUID to EnviarUUID. Any other DataSource value matches no
    ''' Case, so records are left untouched. Errors are rethrown as a plain Exception with the
    ''' method name prefixed.
    ''' </summary>
    Sub AutoCompletarInformacionComprobantes(DataSource As String)
        Try

            LOG("Auto Acompleta Informacion de comprobantes")
            Dim CFDIBAL As New CLS_FacturasCancelacion_BAL
            Dim dataTmp As DataTable = Nothing
            ' dataTmp is used only in the final check; when the pending query returns no rows, the
            ' collected UUIDs stay in EnviarUUID and are not queued.
            dataTmp = CFDIBAL.GetCancelacionesPendientes(TipoPendiente, True)

            Dim CancelacionPorResponderSinRFCEmisorConEstatusEnProceso As List(Of CLS_FacturasCancelacion_Info) =
               CFDIBAL.GetCancelacionesPorResponderSinRFCEmisorConEstatusEnProceso()

            If CancelacionPorResponderSinRFCEmisorConEstatusEnProceso IsNot Nothing AndAlso
           CancelacionPorResponderSinRFCEmisorConEstatusEnProceso.Count > 0 Then

                Dim ComprobanteBAL As New CLS_ReceivedComprobanteBAL
                ' After ConnectionString is assigned, the gMaestra lookups and the two gMaestra
                ' book checks below use the project database named by the general configuration's
                ' project id.
                Dim ConnectionStringGMaestra As String = MOD_Funciones.GetProjectConnectionString(MOD_General.gGeneralConfig.IdGuardataProject)
                Dim gMaestraBAL As New CLS_gMaestraBAL
                gMaestraBAL.ConnectionString = ConnectionStringGMaestra

                Dim BookBAL As New CLS_Book

                ' This check runs before ConnectionString is assigned, so it uses the business
                ' object's default connection, unlike the two gMaestra checks that follow.
                Dim chkEFactReceivedCFD As Boolean = BookBAL.ChkifBookExists("eFact_ReceivedCFD")

                BookBAL.ConnectionString = ConnectionStringGMaestra

                Dim chkGMaestra As Boolean = BookBAL.ChkifBookExists("gMaestra")

                ' The format call yields the book name gMaestraSAT, the book that the AUDITANET
                ' and SAT branch depends on.
                Dim chkGMaestraSAT As Boolean = BookBAL.ChkifBookExists(String.Format("{0}SAT", "gMaestra"))

                For Each transaction As CLS_FacturasCancelacion_Info In CancelacionPorResponderSinRFCEmisorConEstatusEnProceso

                    ' The source name is compared case-insensitively here, as in the download at
                    ' EnviarUUIDAuditaNEt.
                    Select Case DataSource.ToUpper()

                        Case "AUDITANET", "SAT"

                            ' Without the SAT book the record is skipped entirely: it is neither
                            ' filled in nor added to the download list.
                            If chkGMaestraSAT = False Then
                                Continue For
                            End If
                            Dim gMaestraSATBAL As New LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer.CLS_gMaestraSAT_BAL
                            Dim gMaestraSAT = gMaestraSATBAL.GetEntityObjectsByUUID(transaction.UUID,
                                New LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects.CLS_gMaestraSATFieldNames)

                            If gMaestraSAT IsNot Nothing Then
                                ' Only the first character of the type name is kept, upper-cased;
                                ' an empty name would make Substring throw, ending the whole run
                                ' through the outer Catch.
                                transaction.TipoComprobante = gMaestraSAT.TipoComprobante.ToString().Substring(0, 1).ToUpper()
                                transaction.FechaEmision = gMaestraSAT.FechaFacturacion
                                transaction.RFCEmisor = gMaestraSAT.RFCEmisor
                                transaction.RFCReceptor = gMaestraSAT.RFCReceptor
                                transaction.FolioNumber = gMaestraSAT.Folio
                                transaction.FolioSerie = gMaestraSAT.Serie
                                transaction.Total = gMaestraSAT.Total
                                ' The four local comprobante and operation identifiers are set to
                                ' zero in this branch and the GUARDATA one; only the VALIDANET
                                ' branch fills them from a stored comprobante.
                                transaction.ComprobanteId = 0
                                transaction.ComprobanteBookId = 0
                                transaction.OperacionId = 0
                                transaction.OperacionBookId = 0
                                transaction.EmisorRazonSocial = gMaestraSAT.RazonSocialEmisor
                                transaction.ReceptorRazonSocial = gMaestraSAT.RazonSocialReceptor
                                CFDIBAL.Save(transaction)
                            Else
                                ' The first missing UUID starts the list and each later one is
                                ' prefixed with a comma, so three misses A, B, C give "A,B,C".
                                If String.IsNullOrEmpty(EnviarUUID) Then
                                    EnviarUUID = transaction.UUID.ToString()
                                Else
                                    EnviarUUID &= "," & transaction.UUID.ToString()
                                End If

                            End If

                        Case "GUARDATA" 'GuardataNet

                            If chkGMaestra = False Then
                                Continue For
                            End If

                            ' Unlike the SAT branch, this lookup receives the connection string as
                            ' an argument as well as having it set on the object.
                            Dim gmaestraInfo = gMaestraBAL.GetEntityObjectsByUUID(transaction.UUID, ConnectionStringGMaestra)

                            If gmaestraInfo IsNot Nothing Then
                                transaction.TipoComprobante = gmaestraInfo.TipoComprobante.ToString().Substring(0, 1).ToUpper()
                                transaction.FechaEmision = gmaestraInfo.FechaFacturacion
                                transaction.RFCEmisor = gmaestraInfo.RFCEmisor
                                transaction.RFCReceptor = gmaestraInfo.RFCReceptor
                                transaction.FolioNumber = gmaestraInfo.Folio
                                transaction.FolioSerie = gmaestraInfo.Serie
                                transaction.Total = gmaestraInfo.Total
                                transaction.ComprobanteId = 0
                                transaction.ComprobanteBookId = 0
                                transaction.OperacionId = 0
                                transaction.OperacionBookId = 0
                                transaction.EmisorRazonSocial = gmaestraInfo.RazonSocialEmisor
                                transaction.ReceptorRazonSocial = gmaestraInfo.RazonSocialReceptor
                                CFDIBAL.Save(transaction)
                            Else
                                If String.IsNullOrEmpty(EnviarUUID) Then
                                    EnviarUUID = transaction.UUID.ToString()
                                Else
                                    EnviarUUID &= "," & transaction.UUID.ToString()
                                End If

                            End If


                        Case "VALIDANET" 'FacturasNet

                            ' When the received-CFD book is absent, the record is skipped without
                            ' being queued for download.
                            If chkEFactReceivedCFD Then

                                Dim comprobanteInfo As CLS_ComprobanteInfo = ComprobanteBAL.GetComprobante(transaction.UUID)

                                If comprobanteInfo IsNot Nothing Then

                                    With transaction
                                        ' The operation type is mapped to a TypeCFD value and its
                                        ' name is cut to the first character; unlike the other two
                                        ' branches, the letter is not upper-cased.
                                        .TipoComprobante = CType(New CLS_ComprobanteBAL().GetCFDTypeByOperType(comprobanteInfo.OperationType), TypeCFD).ToString().Substring(0, 1)
                                        .FechaEmision = comprobanteInfo.InvoiceDate
                                        .RFCEmisor = comprobanteInfo.EmisorRFC
                                        .RFCReceptor = comprobanteInfo.ReceptorRfc
                                        .FolioNumber = comprobanteInfo.FolioNumber
                                        .FolioSerie = comprobanteInfo.FolioSeries
                                        .Total = comprobanteInfo.Total
                                        .ComprobanteId = comprobanteInfo.Id
                                        .ComprobanteBookId = comprobanteInfo.ComprobanteBookId
                                        .OperacionId = comprobanteInfo.OperationId
                                        .OperacionBookId = comprobanteInfo.OperationBookId
                                        .EmisorRazonSocial = comprobanteInfo.EmisorName
                                        .ReceptorRazonSocial = comprobanteInfo.ReceptorName
                                    End With

                                    CFDIBAL.Save(transaction)
                                Else
                                    If String.IsNullOrEmpty(EnviarUUID) Then
                                        EnviarUUID = transaction.UUID.ToString()
                                    Else
                                        EnviarUUID &= "," & transaction.UUID.ToString()
                                    End If

                                End If

                            End If

                    End Select

                Next

                ' Queuing happens only when ContAuto is zero and the pending query returned rows;
                ' EnviarUUID is then cleared so the next call starts a fresh list. Dictionary.Add
                ' throws if Project is already a key, and the outer Catch rewraps that error.
                If Not String.IsNullOrEmpty(EnviarUUID) And ContAuto = 0 And dataTmp.Rows.Count > 0 Then

                    ProjectandUUIDs.Add(Project, EnviarUUID)

                    EnviarUUID = String.Empty

                End If

            End If

        Catch ex As Exception
            Throw New Exception(String.Format("AutoCompletarInformacionComprobantes: {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' ActualizarTabla shows this value in the last-query label; any failure is rethrown with the
    ''' method name prefixed.
    ''' </summary>
    Private Function GetLastVerify() As String
        Try
            Return New CLS_FacturasCancelacion_BAL().GetLastVerify()
        Catch ex As Exception
            Throw New Exception("GetLastVerify:" & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Responde múltiples cancelaciones
    ''' </summary>
    ''' <param name="UUIDList"></param>
    ''' <param name="CancelacionesPendientes"></param>
    ''' <param name="AceptarCancelacion"></param>
    ''' <param name="CorreoProveedor"></param>
    Private Sub RespuestaMultiple(UUIDList As List(Of String),
                                  CancelacionesPendientes As DataTable,
                                  AceptarCancelacion As Boolean,
                                  Optional CorreoProveedor As String = Nothing,
                                  Optional ByVal Motivo As String = Nothing)

        ' Builds a quoted filter from the non-blank UUIDs and selects the matching pending rows,
        ' sorted by receptor RFC. Each row is answered inside its own Try, so a failure only marks
        ' that row and the loop moves on.
        Try
            Callback.FireEvent(New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo With {
                                                        .StepCustom = "SHOWLOADING"})


            'Obtiene los UUIDCancelacion enviado por parámetro
            Dim FiltroStr As String = String.Empty

            ' A list of "A", "" and "B" gives the filter 'A','B': blank entries are dropped and
            ' each kept UUID is single-quoted for the IN clause.
            For Each UUID As String In UUIDList

                If Not String.IsNullOrWhiteSpace(UUID) Then
                    If Not String.IsNullOrWhiteSpace(FiltroStr) Then FiltroStr &= ","

                    FiltroStr &= String.Format("'{0}'", UUID)
                End If

            Next

            'Filtra los UUIDCancelacion para responderlos

            Dim Rows As DataRow() = CancelacionesPendientes.Select(String.Format("UUID in ({0})",
                                             FiltroStr), "RFCReceptor".ToUpper())

            'Define variables para controlar el UUIDCancelacion procesado, y obtener datos de loSupplier
            Dim RFCReceptorProcesado As String = String.Empty
            ' Because the rows are sorted by receptor RFC, rows for the same receptor are
            ' adjacent, so the connection switch below happens once per receptor rather than once
            ' per row.
            Dim RFCReceptorAnterior As String = String.Empty
            ' ConfigInfo stays Nothing until the first switch; while it is Nothing, both accept
            ' and reject take the test path below.
            Dim ConfigInfo As LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo = Nothing
            Dim FacturasCancelacionBAL As CLS_FacturasCancelacion_BAL = Nothing
            Dim SupplierBAL As CLS_SupplierBAL = Nothing
            Dim CancelacionCFDIBAL As CLS_CancelacionCFDI = Nothing
            Dim supplierInfo As CLS_SupplierInfo
            ' Caches supplier e-mail addresses by issuer RFC for the whole run, so each supplier
            ' that has an address is queried once. Suppliers without an address are not cached and
            ' are queried again for every row.
            Dim MailSuppliers As New Dictionary(Of String, String)
            Dim ContRespondidas As Integer = 0

            For rowPos As Integer = 0 To Rows.Length - 1

                Dim row As DataRow = Rows(rowPos)
                Dim cancelacionPendiente As CLS_FacturasCancelacion_Info

                Try

                    ' Progress is the share of rows started: with 4 rows, the second row reports
                    ' 100 * 2 / 4 = 50. Math.Max keeps the divisor at least 1.
                    Callback.FireEvent(New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo With {
                                                            .StepCustom = "PROGRESS",
                                                            .MssgGral = "Espere un momento",
                                                            .MssgDet = String.Format("Procesando {0} de {1}", rowPos + 1, Rows.Count),
                                                            .IntValue = ((100 * (rowPos + 1)) / Math.Max(1, Rows.Length))})

                    'Revisa si pertenece al mismo RFCReceptor del UUID
                    'procesado anteriormente o es necesario cambiar
                    RFCReceptorProcesado = row("RFCReceptor".ToUpper()).ToString
                    ' RFCReceptorAnterior starts empty, so the first row with a non-empty receptor
                    ' always switches the connection. The business objects are recreated after the
                    ' switch, so later calls go through the instances built for that receptor. The
                    ' receptor is recorded only after a successful switch, so a failed one is tried
                    ' again on the next row of that receptor.
                    If RFCReceptorProcesado <> RFCReceptorAnterior Then
                        ChangeConfig99ConnectionByRFC(RFCReceptorProcesado)
                        ' These objects are built only after ChangeConfig99ConnectionByRFC, so
                        ' every business call for the following rows uses the instances created
                        ' for the current receptor.
                        Dim CFDIBAL As New CLS_ComprobanteBAL
                        FacturasCancelacionBAL = New CLS_FacturasCancelacion_BAL
                        SupplierBAL = New CLS_SupplierBAL
                        CancelacionCFDIBAL = New CLS_CancelacionCFDI
                        InstanceCancelacionCFDI(CancelacionCFDIBAL)
                        Dim gmaestraObservacionBAL As New CLS_gMaestraObservaciones_BAL
                        ' The general configuration is reloaded for each receptor, so the
                        ' production flag checked below comes from that receptor's database.
                        ConfigInfo = New CLS_GeneralConfigBAL().LoadGeneralConfiguracion()
                        RFCReceptorAnterior = RFCReceptorProcesado

                    End If


                    ' The record is reloaded by NUM_DOC instead of using the grid values, so the
                    ' status and RFC checks below see the stored state.
                    cancelacionPendiente = FacturasCancelacionBAL.GetEntityObject(row("NUM_DOC".ToUpper()))

                    If cancelacionPendiente Is Nothing Then Throw New Exception("No se encontró el comprobante.")

                    ' A row that is already answered or no longer in process throws here; the
                    ' row-level Catch turns the message into a SETROWMESSAGE for that row.
                    If cancelacionPendiente.EstatusCancelacion <> CLS_ComprobanteInfo.eEstatusCancelacion.CancelacionEnProceso Then

                        Throw New Exception("El comprobante ya ha sido respondido o no se encuentra en proceso de cancelación.")

                    End If

                    'Revisa si el RFC Emisor es distinto de vacío o NULO, para saber si se encuentra Procesado
                    If String.IsNullOrWhiteSpace(cancelacionPendiente.RFCEmisor) Then
                        Throw New Exception("El comprobante no se encuentra en el sistema. Importe el comprobante correspondiente en uno de los sistemas e intente nuevamente (Guardata, AuditaNet, ValidaNet).")

                    End If

                    Dim ErrorMSG As String = String.Empty

                    'Acepta o rechaza la cancelación
                    If AceptarCancelacion Then

                        'Sólo en producción acepta la cancelación
                        If ConfigInfo IsNot Nothing AndAlso ConfigInfo.CFDIEnProduccion Then
                            ' In production the acceptance is sent with an empty second argument.
                            ' Otherwise no request goes out and only a test message is recorded,
                            ' yet the row is still counted as answered below.
                            CancelacionCFDIBAL.AceptarCancelacion(cancelacionPendiente.UUID, "")
                        Else
                            If Not String.IsNullOrWhiteSpace(ErrorMSG) Then
                                ErrorMSG &= ", "
                            End If

                            ErrorMSG &= String.Format("Prueba de Aceptación Completa.")

                        End If

                    Else

                        'Sólo en producción rechaza la cancelación
                        If ConfigInfo IsNot Nothing AndAlso ConfigInfo.CFDIEnProduccion Then

                            ' The rejection follows the same rule as acceptance: it is sent only
                            ' when the reloaded configuration is marked as production, and
                            ' otherwise only a test message is recorded.
                            CancelacionCFDIBAL.RechazarCancelacion(cancelacionPendiente.UUID, "")

                        Else

                            If Not String.IsNullOrWhiteSpace(ErrorMSG) Then
                                ErrorMSG &= ", "
                            End If

                            ErrorMSG &= String.Format("Prueba de Rechazo Completa.")

                        End If

                    End If

                    ' ContRespondidas counts every row that gets this far, test-mode rows
                    ' included, and feeds the final "Respondidos X de Y" text.
                    ContRespondidas += 1

                    ' Reloading by Id picks up the status written by the accept or reject call. In
                    ' test mode the status is still in process, so the notification block below is
                    ' skipped.
                    cancelacionPendiente = FacturasCancelacionBAL.GetEntityObject(cancelacionPendiente.Id)

                    'Actualiza registro actualizado en el listado
                    If cancelacionPendiente.EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.Cancelada_Aceptada OrElse
                                        cancelacionPendiente.EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.Cancelada_Rechazada Then

                        'Carga el correo de SupplierInfo
                        Try

                            ' The address passed in by the caller is used only when exactly one
                            ' row is answered. For batches the address comes from the cache or,
                            ' failing that, the supplier table.
                            If Rows.Count = 1 AndAlso Not String.IsNullOrWhiteSpace(CorreoProveedor) Then
                                cancelacionPendiente.EmailEmisor = CorreoProveedor

                            Else
                                If MailSuppliers.ContainsKey(cancelacionPendiente.RFCEmisor) Then
                                    cancelacionPendiente.EmailEmisor = MailSuppliers(cancelacionPendiente.RFCEmisor)

                                Else
                                    supplierInfo = SupplierBAL.GetEntityObjectByRfc(cancelacionPendiente.RFCEmisor)

                                    If supplierInfo IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(supplierInfo.Email) Then
                                        MailSuppliers.Add(cancelacionPendiente.RFCEmisor, supplierInfo.Email)
                                        cancelacionPendiente.EmailEmisor = MailSuppliers(cancelacionPendiente.RFCEmisor)

                                    End If

                                End If

                            End If

                        Catch
                        End Try

                        'Agrega el correo del administrador
                        Try
                            ' The administrator address is appended with a semicolon, so a
                            ' supplier address S becomes "S;admin", or just "admin" when no
                            ' supplier address was found. Errors in the supplier and administrator
                            ' lookups are swallowed, so the notification is still attempted.
                            If CancelacionConfigInfo IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(CancelacionConfigInfo.GeneralConfig.AdminEmail) Then

                                If Not String.IsNullOrWhiteSpace(cancelacionPendiente.EmailEmisor) Then
                                    cancelacionPendiente.EmailEmisor &= ";"
                                End If

                                cancelacionPendiente.EmailEmisor &= CancelacionConfigInfo.GeneralConfig.AdminEmail

                            End If

                        Catch
                        End Try

                        'Envía correo de respuesta a proveedor
                        Try

                            cancelacionPendiente.EmailEmisor = cancelacionPendiente.EmailEmisor

                            Dim MotivoR As String

                            ' A custom reason applies only when a single row is answered; batches
                            ' always use the fixed accepted or rejected text.
                            If Rows.Count = 1 AndAlso Not String.IsNullOrWhiteSpace(Motivo) Then
                                MotivoR = Motivo
                            Else
                                MotivoR = If(AceptarCancelacion, "CANCELACIÓN ACEPTADA", "CANCELACIÓN RECHAZADA")

                            End If

                            ' The second argument is True for a rejection and False for an
                            ' acceptance.
                            CancelacionCFDIBAL.NotificarRespuestaAProveedor(cancelacionPendiente,
                                                                   Not AceptarCancelacion,
                                                                   MotivoR)

                        Catch ex As Exception
                            If String.IsNullOrWhiteSpace(ErrorMSG) Then ErrorMSG &= ", "
                            ErrorMSG = String.Format("No fue posible notificar al proveedor: {0}", ex.Message)

                        End Try

                    End If

                    'Lanza evento para actualización de datos
                    Callback.FireEvent(New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo With {
                                                            .StepCustom = "UPDATEROW",
                                                            .Obj = row,
                                                            .StrValue = ErrorMSG,
                                                            .IntValue = cancelacionPendiente.EstatusCancelacion})

                Catch ex As Exception
                    ' Any error in this row, including the validation exceptions above, is
                    ' reported against this row only; ContRespondidas is not incremented if the
                    ' error occurred before the response.
                    Callback.FireEvent(New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo With {
                                                            .StepCustom = "SETROWMESSAGE",
                                                            .Obj = row,
                                                            .StrValue = ex.Message})

                End Try


            Next

            ' The totals use Rows.Count, the number of matched pending rows, which can be lower
            ' than the number of UUIDs passed in when some of them are not in the table.
            Callback.FireEvent(New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo With {
                                                    .StepCustom = "PROGRESS",
                                                    .MssgGral = "Proceso finalizado",
                                                    .MssgDet = String.Format("Respondidos {0} de {1}", ContRespondidas, Rows.Count),
                                                    .IntValue = 100})

            Thread.Sleep(500)

            Callback.FireEvent(New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo With {
                                    .StepCustom = "FINISHED",
                                    .StrValue = String.Format("Proceso finalizado.{0}Respondidos {1} de {2}", ControlChars.NewLine, ContRespondidas, Rows.Count)})

        Catch ex As Exception
            Callback.FireEvent(New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo With {
                    .StepCustom = "ERROR",
                    .StrValue = String.Format("RespuestaMultiple: {0}", ex.Message)})

        Finally
            Callback.FireEvent(New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo With {
                                                            .StepCustom = "HIDELOADING"})

        End Try

    End Sub


    ''' <summary>
    ''' Switches the configuration connection to the receptor's database before reading the
    ''' supplier. If the switch throws, this overload returns Nothing, whereas the one-argument
    ''' overload returns an empty string. The connection is left switched after the call.
    ''' </summary>
    Private Function LoadSupplierEmail(RFCEmisor As String, RfcReceptor As String) As String

        Try
            ChangeConfig99ConnectionByRFC(RfcReceptor)
            Return LoadSupplierEmail(RFCEmisor)

        Catch
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Reads through whatever connection is currently active, so the result depends on the last
    ''' ChangeConfig99ConnectionByRFC call. A lookup error, a missing supplier and a blank address
    ''' all yield String.Empty.
    ''' </summary>
    Private Function LoadSupplierEmail(RFCEmisor As String) As String
        Try
            Dim supplierInfo As CLS_SupplierInfo = New CLS_SupplierBAL().GetEntityObjectByRfc(RFCEmisor)

            If supplierInfo IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(supplierInfo.Email) Then
                Return supplierInfo.Email
            End If

        Catch
        End Try

        Return String.Empty
    End Function


    ''' <summary>
    ''' Runs only when DataSource is "Auditanet", in any case. It starts AuditaNET.exe from the startup
    ''' folder with login, password, "ANED", project and the UUID list, and waits for it to exit.
    ''' An exception hides the splash and is logged in automatic mode, or shown otherwise.
    ''' </summary>
    Private Function EnviarUUIDAuditaNEt(ProjectID As String, UUIDS As String)

        Try

            ' If DataSource is Nothing, ToUpper throws here and the Catch reports it like any
            ' other error.
            If CancelacionConfigInfo.GeneralConfig.DataSource.ToUpper() = "AUDITANET" Then
                ' Each call creates a new splash and stores it in the shared SplashDownloadUUID
                ' field, so the Catch can hide it.
                SplashDownloadUUID = New LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash(Me, LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash.eLoadingType.Default, DevExpress.Utils.HorzAlignment.Center)
                SplashDownloadUUID.Show("Espere un momento", "Procesando...")


                SplashDownloadUUID.Show("Espere un momento", "Descargando Comprobantes.....")

                ' Each argument is wrapped in double quotes, with inner quotes escaped as \" and
                ' Nothing turned into "". A comma-separated UUID list is therefore passed as one
                ' argument.
                Dim quoteArgument As Func(Of String, String) = Function(value) """" & If(value, String.Empty).Replace("""", "\""") & """"
                Dim arguments As String = String.Join(" ", quoteArgument(gUsuario.Login), quoteArgument(gUsuario.Password), quoteArgument("ANED"), quoteArgument(ProjectID), quoteArgument(UUIDS))
                ' EnviarUUID is cleared before the tool starts, so UUIDs collected by a later
                ' autocomplete begin a new list.
                EnviarUUID = String.Empty
                Dim p As New Process()
                p.StartInfo.FileName = System.IO.Path.Combine(Application.StartupPath, "AuditaNET.exe")
                p.StartInfo.Arguments = arguments
                p.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                p.Start()
                ' WaitForExit blocks the calling thread until the tool ends; its exit code is not
                ' read.
                p.WaitForExit()
                SplashDownloadUUID.Show("Espere un momento", "Descarga Finalizada....")
                SplashDownloadUUID.Hide()
            End If
        Catch ex As Exception
            If SplashDownloadUUID IsNot Nothing Then SplashDownloadUUID.Hide()
            If ProcessAuto Then
                LOG(String.Format("EnviarUUIDAuditaNEt: {0}", ex.Message))
            Else
                MessageBox.Show(String.Format("EnviarUUIDAuditaNEt: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Refreshes the last-query label, autocompletes receipt data for the to-respond view, reloads
    ''' pending rows through Callback.RunMethod, rebuilds LoadedUUIDsDictionary from the grid and
    ''' restores the saved grid layout. Finally resets the cursor and re-enables events even after
    ''' the error box is shown.
    ''' </summary>
    Private Function ActualizarTabla()
        Try
            LabelControlConsulta.Text = "Última consulta: " & GetLastVerify()

            'EXTRAER SI LA CANCELACION PENDIENTE ES MIA O CONTRA MI
            If TipoPendiente = eTipoCancelacion.CancelacionesCFDIPendientesParaResponder Then

                Dim CancelacionCFDIBAL As New CLS_CancelacionCFDI
                InstanceCancelacionCFDI(CancelacionCFDIBAL)

                ' When no DataSource is configured, the cancellation object's own autocomplete
                ' runs; otherwise this form's version handles the named source.
                If String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.DataSource) Then

                    CancelacionCFDIBAL.AutoCompletarInformacionComprobantes()

                Else
                    AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)

                End If

            End If

            ' The dictionary is cleared before the reload, so UUIDs from an earlier refresh do not
            ' carry over.
            LoadedUUIDsDictionary.Clear()

            ' LoadPendientes runs on a new thread handed to Callback.RunMethod. The grid scan
            ' below reads whatever table is bound at that moment.
            Callback.RunMethod(New Thread(Sub()
                                              LoadPendientes(True)

                                          End Sub))

            If FacturasGridControl.DataSource IsNot Nothing Then

                Dim gridTable As DataTable = TryCast(FacturasGridControl.DataSource, DataTable)

                If gridTable IsNot Nothing Then
                    For Each row As DataRow In gridTable.Rows
                        ' The key is the issuer RFC in the issued view and the receptor RFC in the
                        ' other views. Rows for receptor R with UUIDs U1, U1 and U2 give R mapped
                        ' to [U1, U2], because duplicates are skipped.
                        Dim rFCEmisorReceptor As String = row(If(TipoPendiente = eTipoCancelacion.CancelacionesCFDIPendientesEmitidas,
                                                     "RFCEmisor".ToUpper(),
                                                     "RFCReceptor".ToUpper())).ToString()
                        Dim uUID As String = row("UUID".ToUpper()).ToString()

                        'Revisa el UUIDCancelacion de la Columna
                        If Not IsDBNull(row("UUID".ToUpper())) AndAlso
                        Not String.IsNullOrWhiteSpace(row("UUID".ToUpper())) Then

                            'Valida si existe la clave del RFC y lo agrega al diccionario 
                            ' para carga de datos posteriores
                            If LoadedUUIDsDictionary.ContainsKey(rFCEmisorReceptor) Then

                                If Not LoadedUUIDsDictionary(rFCEmisorReceptor).Contains(uUID) Then
                                    LoadedUUIDsDictionary(rFCEmisorReceptor).Add(uUID)
                                End If
                            Else
                                LoadedUUIDsDictionary.Add(rFCEmisorReceptor, New List(Of String) From {uUID})
                            End If
                        End If

                    Next

                End If
            End If

            Try
                Dim gstLayout As New LORVAVEX.MINETRA.WinForms.Common.Classes.CLS_xtraGridControl
                ' The layout is keyed by form name and the pending type as an integer, so each
                ' view restores its own columns; any failure here is ignored and the refresh
                ' continues.
                gstLayout.RestoreDevexpressLayout(Me.Name, CInt(TipoPendiente), FacturasGridView)

            Catch
            End Try

        Catch ex As Exception
            MessageBox.Show(String.Format("ActualizarTabla: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        Finally
            Me.Cursor = Cursors.Default
            bEnableEvents = True

        End Try

    End Function

    ''' <summary>
    ''' Shows the SAT login dialog up to three times. An attempt succeeds only when the dialog
    ''' reports no error and its browser exists and points exactly at the portal home page. After a
    ''' successful login a hidden, script-error-suppressed browser is created and sent to the same
    ''' page.
    ''' </summary>
    Public Sub LoginSat()

        Try
            Dim intentos As Integer = 0
            Dim Login As Boolean = True
            Dim splashLogin As New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)
            Do While Login
                intentos += 1
                Dim bLoginCorrecto As Boolean = True
                Dim loginForm = New SATProcess.SatLoginForm
                ' The dialog is created at a tiny size and given the attempt number, which starts
                ' at 1.
                loginForm.Size = New Size(5, 5)
                loginForm.AttemptLogin = intentos
                loginForm.ShowDialog()
                If Not String.IsNullOrEmpty(loginForm.ErrorMessage) Then
                    bLoginCorrecto = False
                ElseIf loginForm.WebBrowserSAT Is Nothing Then
                    bLoginCorrecto = False
                ElseIf loginForm.WebBrowserSAT IsNot Nothing Then
                    If loginForm.WebBrowserSAT.Url Is Nothing OrElse loginForm.WebBrowserSAT.Url.ToString <> "https://portalcfdi.facturaelectronica.sat.gob.mx/" Then
                        bLoginCorrecto = False
                    End If
                ElseIf loginForm.WebBrowserSAT IsNot Nothing AndAlso loginForm.WebBrowserSAT.Document IsNot Nothing Then
                    If loginForm.WebBrowserSAT.Document.GetElementById("ctl00_MainContent_UpnlBusqueda") Is Nothing Then
                        bLoginCorrecto = False
                    End If

                End If
                ' A failed attempt is final only on the third try: automatic mode logs and closes
                ' the form, interactive mode throws. Earlier failures loop and show a new dialog.
                If bLoginCorrecto = False And intentos = 3 Then
                    If ProcessAuto Then
                        LOG(String.Format("No se pudo iniciar sesión en SAT: {0}", loginForm.ErrorMessage))
                        Me.Close()
                        Return
                    Else
                        Throw New Exception(String.Format("No se pudo iniciar sesión en SAT: {0}", loginForm.ErrorMessage))
                    End If
                End If
                If bLoginCorrecto Then
                    Login = False
                End If
            Loop
            ' CheckForIllegalCrossThreadCalls is a shared Control property, so setting it turns
            ' off cross-thread call checks for every control, not just this form.
            CheckForIllegalCrossThreadCalls = False
            SatBrowserHide = New WebBrowser
            SatBrowserHide.ScriptErrorsSuppressed = True
            ' CLS_SATProcess keeps its step and link in shared members; both are set before
            ' Navigate starts loading the portal in the hidden browser.
            CLS_SATProcess.CurrentStep = CLS_SATProcess.SATStep.ListaUUIDs
            CLS_SATProcess.CurrentLink = "https://portalcfdi.facturaelectronica.sat.gob.mx/"
            SatBrowserHide.Navigate("https://portalcfdi.facturaelectronica.sat.gob.mx/")
            ' The wait-form manager is closed only if its form is visible.
            If splashLogin.IsSplashFormVisible = True Then
                splashLogin.CloseWaitForm()
            End If
        Catch ex As Exception
            ' In automatic mode, login errors are logged with their message and the form closes.
            If ProcessAuto = True Then
                LOG(String.Format("Error loginSat(): {0}", ex.Message))
                Me.Close()
            Else
                Throw New Exception(String.Format("No se pudo iniciar sesión en SAT: {0}", ex.Message))
            End If
        End Try

    End Sub

End Class
