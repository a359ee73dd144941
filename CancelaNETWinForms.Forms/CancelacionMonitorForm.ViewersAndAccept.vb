' Handles four ribbon buttons on the cancellation monitor. Three of them show the PDF, the XML or
' the cancellation acknowledgement XML of one selected invoice, and the fourth accepts a pending
' cancellation request. Every handler follows the same path. It blocks re-entry through
' bEnableEvents, collects the selected data rows, requires exactly one, reads the RFC from that
' row, switches the Config99 connection to that RFC and only then loads the general configuration
' to get the Guardata project id. Its Finally block always closes the wait form, clears the status
' message, restores the cursor and turns bEnableEvents back on.
Imports LORVAVEX.PROCNASA.Funciones
Imports DevExpress.XtraSplashScreen
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.MINETRA.Satelites
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.CancelaNETForms

Partial Public Class CancelacionMonitorForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

#Region "Ver Cfdi"
    Private Sub VerPDFBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles VerPDFBarButtonItem.ItemClick
        ' bEnableEvents works as a re-entry guard: a click that arrives while another handler is
        ' running is ignored silently. Each Exit Sub below sits inside the Try, so the Finally
        ' block still runs and sets the flag back to True.
        If bEnableEvents Then
            bEnableEvents = False

            Cursor = Cursors.WaitCursor
            ' The wait form is created here but not shown until the selection has been validated,
            ' so the close calls in the early-exit branches have nothing to close in this handler.
            Dim splashManager As New SplashScreenManager(Me, GetType(WaitForm1), True, False)
            Try
                Me.SetProgramMessage("Intentando visualizar la factura...")
                Dim rows As New List(Of Integer)
                ' GetSelectedRows can return group-row handles when the grid is grouped, so only
                ' data rows are kept. Selecting one group header plus one invoice therefore counts
                ' as a single selection.
                For Each i As Integer In FacturasGridView.GetSelectedRows
                    If Not FacturasGridView.IsGroupRow(i) Then
                        rows.Add(i)
                    End If
                Next
                ' Exactly one invoice must be selected: zero rows and two or more rows each show a
                ' message and leave without calling the viewer.
                If rows.Count <= 0 Then
                    If splashManager.IsSplashFormVisible Then splashManager.CloseWaitForm()

                    MessageBox.Show("No se ha seleccionado ninguna factura para visualizar.",
                                 "Información",
                                 MessageBoxButtons.OK,
                                 MessageBoxIcon.Information)
                    Exit Sub
                End If
                If rows.Count > 1 Then
                    If splashManager.IsSplashFormVisible Then splashManager.CloseWaitForm()

                    MessageBox.Show("Debe seleccionar solo una factura para visualizar.",
                                 "Información",
                                 MessageBoxButtons.OK,
                                 MessageBoxIcon.Information)
                    Exit Sub
                End If

                splashManager.ShowWaitForm()
                splashManager.SetWaitFormCaption("Espere un momento...")
                splashManager.SetWaitFormDescription("Cargando Formato...")

                Dim row As Integer = rows(0)
                ' Column names are passed in upper case ("UUID", "COMPROBANTEBOOKID"), which
                ' matches how the grid's fields are named. The cell values come back as Object and
                ' are converted implicitly.
                Dim UUID As String = Me.FacturasGridView.GetRowCellValue(row, "UUID".ToUpper)
                Dim ComprobanteBookId As String = Me.FacturasGridView.GetRowCellValue(row, "ComprobanteBookId".ToUpper)
                ' The RFC column depends on the monitor mode: Emitida reads RFCEmisor, and any
                ' other TipoPendiente reads RFCReceptor. The RFC read here is what
                ' ChangeConfig99ConnectionByRFC receives next.
                Dim RFCEmisorOReceptor As String = Me.FacturasGridView.GetRowCellValue(row, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Emitida, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper))

                ' The connection is switched before LoadGeneralConfiguracion, so the configuration
                ' is read after the switch for this row's RFC.
                ChangeConfig99ConnectionByRFC(RFCEmisorOReceptor)
                Dim eFacturasConfig = (New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL).LoadGeneralConfiguracion

                ' Only the Guardata module is registered, keyed to the project id taken from the
                ' configuration that was just loaded.
                Dim Docs = New Dictionary(Of MOD_Funciones.eCFDModules, Integer)
                Docs.Add(MOD_Funciones.eCFDModules.Guardata, eFacturasConfig.IdGuardataProject)

                ' The wait form is closed before VerFormato so that it does not sit over the
                ' document that VerFormato opens.
                If splashManager.IsSplashFormVisible Then splashManager.CloseWaitForm()

                ' ComprobanteBookId was read as a String and is converted with CInt here. Emitida
                ' mode passes 3 and the other mode passes 2, using the same mode test as the RFC
                ' column.
                CancelaNET.MOD_Funciones.VerFormato(Docs, UUID, CInt(ComprobanteBookId), If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Emitida, 3, 2), True) 'Ver PDF

            Catch ex As Exception
                ' Any failure while reading cells, switching the connection or loading the
                ' document ends here, with the handler name prefixed to the message.
                If splashManager.IsSplashFormVisible Then splashManager.CloseWaitForm()

                MessageBox.Show(String.Format("VerPDFBarButtonItem_ItemClick: {0}", ex.Message),
                                 "Información",
                                 MessageBoxButtons.OK,
                                 MessageBoxIcon.Exclamation)
            Finally
                If splashManager.IsSplashFormVisible Then splashManager.CloseWaitForm()
                Me.SetProgramMessage(String.Empty)
                bEnableEvents = True
                Cursor = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Does the same as the PDF handler, but shows the wait form before validating the selection
    ''' and opens the XML text in a viewer form instead.
    ''' </summary>
    Private Sub VerXmlBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles VerXmlBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False

            Cursor = Cursors.WaitCursor
            Dim splashManager As New SplashScreenManager(Me, GetType(WaitForm1), True, False)
            Try
                ' Here the wait form is visible from the start, so the close calls in the
                ' selection-error branches below actually hide it before the message box appears.
                splashManager.ShowWaitForm()
                splashManager.SetWaitFormCaption("Espere un momento...")
                splashManager.SetWaitFormDescription("Cargando Xml del comprobante...")
                Me.SetProgramMessage("Cargando Xml...")
                Dim rows As New List(Of Integer)
                For Each rHandle As Integer In FacturasGridView.GetSelectedRows
                    If Not FacturasGridView.IsGroupRow(rHandle) Then
                        rows.Add(rHandle)
                    End If
                Next
                If rows.Count <= 0 Then
                    If splashManager.IsSplashFormVisible Then splashManager.CloseWaitForm()

                    MessageBox.Show("No se ha seleccionado ninguna factura para visualizar.",
                                 "Información",
                                 MessageBoxButtons.OK,
                                 MessageBoxIcon.Information)
                    Exit Sub
                End If
                If rows.Count > 1 Then
                    If splashManager.IsSplashFormVisible Then splashManager.CloseWaitForm()

                    MessageBox.Show("Debe seleccionar solo una factura para visualizar",
                                 "Información",
                                 MessageBoxButtons.OK,
                                 MessageBoxIcon.Information)
                    Exit Sub
                End If

                Dim row As Integer = rows(0)
                Dim RFCEmisorOReceptor As String = Me.FacturasGridView.GetRowCellValue(row, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Emitida, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper))
                Dim UUID As String = Me.FacturasGridView.GetRowCellValue(row, "UUID".ToUpper)
                ' The book id is read directly into an Integer here, while the PDF handler reads a
                ' String and converts it.
                Dim ComprobanteBookId As Integer = Me.FacturasGridView.GetRowCellValue(row, "ComprobanteBookId".ToUpper)

                ChangeConfig99ConnectionByRFC(RFCEmisorOReceptor)

                Dim eFacturasConfig = (New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL).LoadGeneralConfiguracion

                Dim Docs = New Dictionary(Of MOD_Funciones.eCFDModules, Integer)
                Docs.Add(MOD_Funciones.eCFDModules.Guardata, eFacturasConfig.IdGuardataProject)
                ' GetXml receives the same arguments as VerFormato, including the 3/2 mode value,
                ' and returns the XML as a string.
                Dim cfdiXml As String = CancelaNET.MOD_Funciones.GetXml(Docs, UUID, ComprobanteBookId, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Emitida, 3, 2), True)

                If splashManager.IsSplashFormVisible Then splashManager.CloseWaitForm()

                ' The viewer receives a CLS_ComprobanteInfo object whose only populated property
                ' is CFDXML. It opens modally, centred on this form, after the wait form has
                ' closed.
                Dim vistaXml As New eFacturasWinForms.xFEC750010(New Facturak.CLS_ComprobanteInfo With {
                    .CFDXML = cfdiXml
                })
                vistaXml.StartPosition = FormStartPosition.CenterParent
                vistaXml.ShowDialog()
            Catch ex As Exception
                If splashManager.IsSplashFormVisible Then splashManager.CloseWaitForm()

                MessageBox.Show(String.Format("VerXmlBarButtonItem_ItemClick: {0}", ex.Message),
                                 "Información",
                                 MessageBoxButtons.OK,
                                 MessageBoxIcon.Exclamation)
            Finally
                If splashManager.IsSplashFormVisible Then splashManager.CloseWaitForm()
                Me.SetProgramMessage(String.Empty)
                Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Identical to the XML handler except that the text shown comes from GetAcuseCancelado, which
    ''' returns the cancellation acknowledgement rather than the invoice XML.
    ''' </summary>
    Private Sub VerAcuseXmlBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles VerAcuseXmlBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False

            Cursor = Cursors.WaitCursor
            Dim splashManager As New SplashScreenManager(Me, GetType(WaitForm1), True, False)
            Try
                splashManager.ShowWaitForm()
                splashManager.SetWaitFormCaption("Espere un momento...")
                splashManager.SetWaitFormDescription("Cargando Acuse Xml...")
                Me.SetProgramMessage("Cargando Acuse Xml")
                Dim rows As New List(Of Integer)
                For Each rHandle As Integer In FacturasGridView.GetSelectedRows
                    If Not FacturasGridView.IsGroupRow(rHandle) Then
                        rows.Add(rHandle)
                    End If
                Next
                If rows.Count <= 0 Then
                    If splashManager.IsSplashFormVisible Then splashManager.CloseWaitForm()

                    MessageBox.Show("No se ha seleccionado ninguna factura para visualizar el acuse de cancelación",
                                 "Información",
                                 MessageBoxButtons.OK,
                                 MessageBoxIcon.Information)
                    Exit Sub
                End If
                If rows.Count > 1 Then
                    If splashManager.IsSplashFormVisible Then splashManager.CloseWaitForm()

                    MessageBox.Show("Debe seleccionar solo una factura para visualizar el acuse de cancelación",
                                 "Información",
                                 MessageBoxButtons.OK,
                                 MessageBoxIcon.Information)
                    Exit Sub
                End If

                Dim row As Integer = rows(0)
                Dim RFCEmisorOReceptor As String = Me.FacturasGridView.GetRowCellValue(row, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Emitida, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper))
                Dim UUID As String = Me.FacturasGridView.GetRowCellValue(row, "UUID".ToUpper)
                Dim ComprobanteBookId As Integer = Me.FacturasGridView.GetRowCellValue(row, "ComprobanteBookId".ToUpper)

                ChangeConfig99ConnectionByRFC(RFCEmisorOReceptor)

                Dim eFacturasConfig = (New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL).LoadGeneralConfiguracion

                Dim Docs = New Dictionary(Of MOD_Funciones.eCFDModules, Integer)
                Docs.Add(MOD_Funciones.eCFDModules.Guardata, eFacturasConfig.IdGuardataProject)
                ' The acknowledgement is placed in CFDXML, so the same XML viewer form is reused
                ' to display it.
                Dim cfdiXml As String = CancelaNET.MOD_Funciones.GetAcuseCancelado(Docs, UUID, ComprobanteBookId, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Emitida, 3, 2), True)

                If splashManager.IsSplashFormVisible Then splashManager.CloseWaitForm()

                Dim vistaXml As New eFacturasWinForms.xFEC750010(New Facturak.CLS_ComprobanteInfo With {
                    .CFDXML = cfdiXml
                })
                vistaXml.StartPosition = FormStartPosition.CenterParent
                vistaXml.ShowDialog()
            Catch ex As Exception
                If splashManager.IsSplashFormVisible Then splashManager.CloseWaitForm()

                MessageBox.Show(String.Format("VerAcuseXmlBarButtonItem_ItemClick: {0}", ex.Message),
                                 "Información",
                                 MessageBoxButtons.OK,
                                 MessageBoxIcon.Exclamation)
            Finally
                If splashManager.IsSplashFormVisible Then splashManager.CloseWaitForm()
                Me.SetProgramMessage(String.Empty)
                Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If

    End Sub
#End Region

#Region "Aceptar cancelación"
    ''' <summary>
    ''' Accepts a cancellation request for one selected row. It first checks that the record exists,
    ''' then checks its status with GetCfdiStatus, then asks for confirmation. After that it sends
    ''' the acceptance, notifies the supplier and reloads the grid.
    ''' </summary>
    Private Sub AceptarCancelacionBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles AceptarCancelacionBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False

            Cursor = Cursors.WaitCursor
            Dim splashManager As New SplashScreenManager(Me, GetType(WaitForm1), True, False)
            Try
                Me.SetProgramMessage("Aceptación cancelación")
                Dim rows As New List(Of Integer)
                For Each rHandle As Integer In FacturasGridView.GetSelectedRows
                    If Not FacturasGridView.IsGroupRow(rHandle) Then
                        rows.Add(rHandle)
                    End If
                Next

                If rows.Count <= 0 Then
                    If splashManager.IsSplashFormVisible Then splashManager.CloseWaitForm()

                    MessageBox.Show("No se ha seleccionado ningún comprobante.",
                            "Información",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Information)
                    Exit Sub
                End If

                If rows.Count > 1 Then
                    If splashManager.IsSplashFormVisible Then splashManager.CloseWaitForm()

                    MessageBox.Show("Debe seleccionar solo un comprobante para ACEPTAR la cancelación.",
                            "Información",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Information)
                    Exit Sub
                End If

                Dim row As Integer = rows(0)
                ' As in the viewers, the RFC column depends on the mode, and the Config99
                ' connection is switched before the general configuration is loaded.
                Dim RFCEmisorOReceptor As String = Me.FacturasGridView.GetRowCellValue(row, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Emitida, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper))

                ChangeConfig99ConnectionByRFC(RFCEmisorOReceptor)
                Dim GeneralConfiguration = (New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL).LoadGeneralConfiguracion

                Dim ComprobanteBAL As New CLS_ComprobanteBAL

                Dim cancelacionBAL As New Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL
                Dim cancelacionInfo As New Facturak.EntityObjects.CLS_FacturasCancelacion_Info
                ' The record is fetched again by its NUM_DOC column value, so RFCEmisor,
                ' RFCReceptor, Total and UUID come from the stored record rather than from the
                ' grid cells.
                cancelacionInfo = cancelacionBAL.GetEntityObject(Me.FacturasGridView.GetRowCellValue(rows(0), "NUM_DOC".ToUpper))

                If cancelacionInfo Is Nothing Then
                    If splashManager.IsSplashFormVisible Then splashManager.CloseWaitForm()

                    MessageBox.Show("No se encontró el comprobante.",
                               "Información",
                               MessageBoxButtons.OK,
                               MessageBoxIcon.Information)
                    Exit Sub
                End If

                ' An existing record with an empty RFCEmisor cannot be accepted from here. The
                ' message sends the user to the SAT portal, or asks them to import the invoice and
                ' try again.
                If String.IsNullOrWhiteSpace(cancelacionInfo.RFCEmisor) Then
                    If splashManager.IsSplashFormVisible Then splashManager.CloseWaitForm()

                    MessageBox.Show($"El comprobante [UUID: {cancelacionInfo.UUID}] no se encuentra en el sistema (Guardata, ValidaNet). Favor de reponder desde el portal del SAT o importe el comprobante correspondiente a uno de los sistemas mencionados e intente nuevamente.",
                            "Información",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Information)
                    Exit Sub
                End If

                ' The status lookup needs all four values (emisor, receptor, total and UUID). A
                ' Nothing result stops the handler below without sending anything.
                Dim CfdiStatusInfo As CLS_CfdiStatusInfo = CLS_ComprobanteBAL.GetCfdiStatus(cancelacionInfo.RFCEmisor, cancelacionInfo.RFCReceptor, cancelacionInfo.Total, cancelacionInfo.UUID)

                If CfdiStatusInfo Is Nothing Then
                    MessageBox.Show("No fue posible obtener un estatus.",
                           "Información",
                           MessageBoxButtons.OK,
                           MessageBoxIcon.Information)
                    Exit Sub
                End If

                ' Trim, upper-casing and replacing spaces with underscores turn a value such as "
                ' en proceso" into "EN_PROCESO" before RemoveSpecialCharacters is applied.
                ' Anything other than that value, including a blank status, shows the full status
                ' details and stops.
                If String.IsNullOrWhiteSpace(CfdiStatusInfo.EstatusCancelacion) OrElse RemoveSpecialCharacters(CfdiStatusInfo.EstatusCancelacion.Trim.ToUpper.Replace(" ", "_")) <> "EN_PROCESO" Then
                    With CfdiStatusInfo
                        MessageBox.Show($"El comprobante no se encuentra en proceso de cancelación, el estatus actual del comprobante es el siguiente:{vbNewLine}{vbNewLine}RfcEmisor: {.RfcEmisor}{vbNewLine}RfcReceptor: {.RfcReceptor}{vbNewLine}Total: {.Total}{vbNewLine}UUID: {.UUID}{vbNewLine}CodigoEstatus: {.CodigoEstatus}{vbNewLine}Estado: {.Estado}{vbNewLine}EsCancelable: {.EsCancelable}{vbNewLine}EstatusCancelacion: {.EstatusCancelacion}",
                            "Estatus CFDI",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Information)
                    End With
                    Exit Sub
                End If

                ' Only from this point is the wait form closed, so that the confirmation dialog is
                ' not covered. Up to here it was never shown in this handler.
                If splashManager.IsSplashFormVisible Then splashManager.CloseWaitForm()

                ' The supplier email comes from the grid first. If that cell is blank,
                ' LoadSupplierEmail looks it up by the record's RFCEmisor.
                Dim SupplierEMail As String = Me.FacturasGridView.GetRowCellValue(row, "EmailEmisor".ToUpper()).ToString()
                If String.IsNullOrWhiteSpace(SupplierEMail) Then
                    SupplierEMail = LoadSupplierEmail(cancelacionInfo.RFCEmisor)
                End If
                Dim Question As String = String.Format("¿ACEPTAR la cancelación del comprobante [Serie: {0}] [Folio: {1}] [Proveedor: {2}]?",
                                                       cancelacionInfo.FolioSerie,
                                                       cancelacionInfo.FolioNumber,
                                                       cancelacionInfo.RFCEmisor)
                ' The dialog is pre-filled with the email and the question text, and the user may
                ' change the email and enter comments. Only a Yes result continues, and any other
                ' result ends the handler with nothing sent.
                Dim dialogForm = New xCNC120010 With {
                    .Email = SupplierEMail,
                    .QuestionMssg = Question
                }
                If dialogForm.ShowDialog = Windows.Forms.DialogResult.Yes Then
                    splashManager.ShowWaitForm()
                    splashManager.SetWaitFormCaption("Espere un momento...")
                    splashManager.SetWaitFormDescription("Enviando respuesta...")

                    ' The user's comments become MotivoCancelacion, which is the reason passed to
                    ' AceptarCancelacion on the next lines.
                    cancelacionInfo.MotivoCancelacion = dialogForm.Comments.ToString.Trim

                    Dim cancelacionCFDI As New Facturak.BusinessLayer.CLS_CancelacionCFDI
                    ' InstanceCancelacionCFDI is called on the new object before it is used for
                    ' the acceptance or the notification.
                    InstanceCancelacionCFDI(cancelacionCFDI)

                    ' If the acceptance throws, control jumps to the outer Catch. In that case no
                    ' notification is sent and the grid is not reloaded.
                    cancelacionCFDI.AceptarCancelacion(cancelacionInfo.UUID, cancelacionInfo.MotivoCancelacion)

                    Dim mssg As String = Nothing
                    ' Notification errors are caught separately because the acceptance has already
                    ' been sent at this point. A failed email is therefore reported as a partial
                    ' error, and the grid is still reloaded.
                    Try
                        cancelacionInfo.EmailEmisor = dialogForm.Email
                        ' When an admin email is configured, it is appended with a semicolon to
                        ' the email from the dialog. For example, the address "A" plus admin "B"
                        ' becomes "A;B".
                        If CancelacionConfigInfo IsNot Nothing AndAlso Not String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.AdminEmail) Then
                            cancelacionInfo.EmailEmisor &= ";" & CancelacionConfigInfo.GeneralConfig.AdminEmail
                        End If
                        cancelacionCFDI.NotificarRespuestaAProveedor(cancelacionInfo, False, dialogForm.Comments)

                    Catch ex As Exception
                        ' mssg starts as Nothing, and concatenating with Nothing yields just the
                        ' exception message. A non-empty mssg later selects the warning text.
                        mssg &= ex.Message
                    End Try
                    ' The pending list is reloaded after the acceptance, even if the notification
                    ' failed, so the grid shows the request's new state.
                    Me.FacturasGridControl.DataSource = LoadPendientes(False)

                    If splashManager.IsSplashFormVisible Then splashManager.CloseWaitForm()

                    ' A blank mssg means both the acceptance and the notification succeeded.
                    ' Otherwise the message reports that the process finished and appends the
                    ' notification error.
                    If String.IsNullOrWhiteSpace(mssg) Then
                        MessageBox.Show("Proceso finalizado correctamente.",
                           "Información",
                           MessageBoxButtons.OK,
                           MessageBoxIcon.Information)
                    Else
                        MessageBox.Show($"Proceso finalizado, sin embargo ocurrieron algunos errores: {mssg}",
                           "Información",
                           MessageBoxButtons.OK,
                           MessageBoxIcon.Exclamation)
                    End If
                End If

            Catch ex As Exception
                ' Failures before or during AceptarCancelacion end here and show only the
                ' exception text, without the handler name that the viewer handlers add.
                If splashManager.IsSplashFormVisible Then splashManager.CloseWaitForm()
                MessageBox.Show(ex.Message,
                                 "Información",
                                 MessageBoxButtons.OK,
                                 MessageBoxIcon.Exclamation)
            Finally
                ' This cleanup runs on every path, including the Exit Sub branches and a cancelled
                ' dialog, so the form is never left with a wait cursor or with events disabled.
                If splashManager.IsSplashFormVisible Then splashManager.CloseWaitForm()
                Me.SetProgramMessage(String.Empty)
                Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub
#End Region

End Class
