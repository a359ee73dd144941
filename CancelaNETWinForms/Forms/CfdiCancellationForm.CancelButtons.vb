Imports LORVAVEX.MINETRA
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.Classes
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.WinForms.Common
Imports LORVAVEX.PROCNASA.[GLOBAL]

Namespace Forms

    Partial Public Class CfdiCancellationForm
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

        Friend WithEvents SearchSimpleButton As DevExpress.XtraEditors.SimpleButton

        ' Declare Variables
        Private gMaestraSAT_BAL As CLS_gMaestraSAT_BAL
        Private splashScreenManager As DevExpress.XtraSplashScreen.SplashScreenManager
        Private CancelacionBAL As CLS_Cancelaciones

#Region "EVENTOS PRINCIPALES Y DE CONTROLES"

        Private Sub CancelBarButtonItem_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs)
            ' //Validar: que este habilitado el evento
            If Me.bEnableEvents = True Then
                ' //Reglas del negocio 
                Me.bEnableEvents = False
                Me.Cursor = Cursors.WaitCursor
                splashScreenManager = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(WinForms.WaitForm1), True, True)
                Try
                    ' // Valida que se haya seleccionado algún registro para ser cancelado
                    If Me.ValidateSelection() = False Then Exit Sub

                    ' //Obtiene la información del CFDI a cancelar
                    Dim oCFDI As CLS_gMaestraInfo = Me.gMaestraSAT_BAL.GetCFDIByUUID(TryCast(Me.TempGridCheckMarkSelection.GetSelectedRow(0), DataRowView)("uuid").ToString())

                    ' //Obtiene el estatus actual del SAT
                    Dim oCFDIStatus As CLS_CfdiStatusInfo = Me.CancelacionBAL.ConsultaEstatusCFDI(oCFDI, Nothing)
                    ' //Agrega registro al log
                    CLS_Cancelaciones.Logs(oCFDI.uuid, String.Format("Se obtiene Información del CFDI con folio fiscal {0}, RFCEmisor: {1}, RFCReceptor: {2}, Total: {3}",
                                                                     oCFDI.uuid, oCFDI.RFCEmisor, oCFDI.RFCReceptor, oCFDI.Total))

                    Dim oResult As Tuple(Of Boolean, String) = ValidateCFDI(oCFDI, oCFDIStatus)

                    ' //Si al validar el CFDI, responde que no se debe continuar con el proceso de 
                    ' //cancelación, el proceso lo abandona 
                    If oResult.Item1 = False Then
                        MessageBox.Show(oResult.Item2, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information) : Exit Sub
                    End If

                    ' //Recupera el motivo de la cancelación en formato numérico 
                    ' //Se recupera aquí, debido que se puede que como el motivo de cancelación lo 
                    ' //haya recuperado el SAT (porque el CFB no lo tenga almacenado), y porque hay reglas cuando
                    ' //el motivo de cancelación es 01, en donde debe primer cancelar primeramente los CFDIs
                    ' //relacionados, así que aquí es un punto de control e identificación de ese requerimiento 
                    Dim eEsCancelable As CLS_ComprobanteInfo.eEsCancelable = CType(CLS_CancelacionCFDI.GetEnumEsCancelable(oCFDIStatus.EsCancelable), CLS_ComprobanteInfo.eEsCancelable)

                    ' //Agrega registro al log
                    CLS_Cancelaciones.Logs(oCFDI.uuid, String.Format("Inicia cancelación del CFDI con folio fiscal {0}.", oCFDI.uuid))

                    CLS_Cancelaciones.Logs(oCFDI.uuid, String.Format("EstatusCancelacion: {0}, esCancelable: {1}, es cancelable2: {2}",
                                                                     Convert.ToString(eEsCancelable).Trim(),
                                                                     Convert.ToString(oCFDIStatus.EsCancelable).Trim().ToUpper() = "NO CANCELABLE",
                                                                     eEsCancelable))

                    ' //Se solicita al usuario el motivo de cancelación 
                    Dim oForm As New InternalCancellationForm
                    With oForm
                        ' //Si el estatus actual es de Cancelado, se muestra la opción de Cancelación Interna 
                        .UUIDToCancel = oCFDI.uuid
                        .eEsCancelable = eEsCancelable
                        ' //SE INDICA QUE SUSTITUIRÁ EL CFDI A CANCELAR, PARA DEJAR MARCADO O SELECCIONADO
                        ' //LA OPCIÓN SUSTITUIDO
                        .IsSustitucion = (Convert.ToString(oCFDIStatus.EsCancelable).Trim().ToUpper() = "NO CANCELABLE")

                        .ShowDialog()
                        ' //Si el usuario hace click sobre el botón Salir, entonces se aborta la cancelación, no se realiza nada
                        If .ResultValidation <> System.Windows.Forms.DialogResult.OK Then Exit Sub

                        ' //Agrega registro al log
                        CLS_Cancelaciones.Logs(oCFDI.uuid, String.Format("MotivoSAT: {0}, UUIDSustitucionSAT: {1}, FolioCancelacionInterno: {2}, MotivoCancelacionInterno: {3}",
                                                                         .motivoCancelacionSAT, .uuidSustitucionSAT, .folioCancelacionERP, .motivoCancelacionERP))

                        ' //Solicita confirmación para ejecutar el proceso 
                        If MessageBox.Show("¿Desea continuar con la cancelación?", "Información", MessageBoxButtons.OKCancel, MessageBoxIcon.Information) = System.Windows.Forms.DialogResult.Cancel Then
                            MessageBox.Show("No se continuó con el proceso de cancelación.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        End If

                        ' //MUESTRO LA MASCARA DE ESPERA POR CADA PROCESO DE CANCELACIÓN
                        splashScreenManager.ShowWaitForm()
                        splashScreenManager.SetWaitFormCaption("Por favor, espere un momento...")
                        splashScreenManager.SetWaitFormDescription("Cancelando el comprobante...")
                        splashScreenManager.SetWaitFormDescription("Verificando documentos relacionados")

                        ' //En caso de que el motivo de cancelación sea 01 
                        ' //se verifica que el UUID de sustitución aparezca como documento relacionado.
                        ' //En el factura principal se almacena el 'UUIDSustitución' Y en las facturas relacionadas
                        ' //el 'UUIDRelacionado' es el mismo.
                        ' //Reglas de SAT motivo de cancelación 01 Comprobantes emitidos con errores con relación 
                        ' //dos primeros dígitos número, dos tercias dígitos número relacionados al UUID.
                        If .motivoCancelacionSAT = "01" Then
                            ' //Recupera aquellos documentos relacionados donde el UUID de susitución se encuentre
                            ' //relacionado en el XML como documento relacionado, 
                            ' //si no lo encuentra, le indica al usuario que no esta relacionados
                            ' //si el usuario acepta que continue el proceso, continua con el proceso de sustitución
                            If CancelacionBAL.ObtenerDocumentosRelacionado(oCFDI.uuid, Nothing).FindAll(Function(doc) doc.uuid = .uuidSustitucionSAT).Count = 0 Then
                                If MessageBox.Show(String.Format("El UUID de susitución no se encuentra relacionado a la factura por cancelar{0}¿Desea continuar con la cancelación?", Environment.NewLine), "Información", MessageBoxButtons.OKCancel, MessageBoxIcon.Information) = System.Windows.Forms.DialogResult.Cancel Then
                                    MessageBox.Show("No se continuó con el proceso de cancelación.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                    Exit Sub
                                End If
                            End If
                        End If

                        ' //Cancela los documentos relacionados a la factura donde la factura a cancelar aparece como documento
                        ' //relacionado previamente y es cancelada en el SAT
                        ' //Si realiza el proceso de cancelación continua con el proceso de cancelación de la factura
                        If CancelacionBAL.CancelarDocumentosRelacionados(oCFDI.uuid, .uuidSustitucionSAT, .folioCancelacionERP, .motivoCancelacionERP) = True Then
                            CLS_Cancelaciones.Logs(oCFDI.uuid, "Cancelación de la Factura.")
                            ' //Finaliza el proceso de cancelación de la factura seleccionada
                            Dim _meMsg = If(CancelacionBAL.CancelaCFDI(oCFDI, .motivoCancelacionSAT, .uuidSustitucionSAT, .folioCancelacionERP, .motivoCancelacionERP, False) = True, "Cancelación realizada correctamente.", "Fallo el intento de cancelación, revisar el estatus de la cancelación en el histórico de cancelación clientes.")
                            MessageBox.Show(String.Format("{0}", _meMsg), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            CLS_Cancelaciones.Logs(oCFDI.uuid, String.Format("Finaliza cancelación del CFDI con folio fiscal {0}.", oCFDI.uuid))
                            If splashScreenManager.IsSplashFormVisible Then
                                splashScreenManager.CloseWaitForm()
                            End If
                        Else
                            ' //Si el UUID de Susitución (reemplazo) tiene comprobantes que deben ser cancelados debido a susitución
                            ' //El sistema notifica al usuario, para que primero cancele aquellos comprobantes, y se vuelve a intentar
                            ' //cancelar la factura principal.
                            MessageBox.Show(String.Format("El Comprobante con Serie: {0} Folio: {1} no se puede cancelar porque tiene documentos relacionados pendientes de cancelar.", oCFDI.Serie, oCFDI.Folio), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                    End With
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Finally
                    If splashScreenManager.IsSplashFormVisible Then
                        splashScreenManager.CloseWaitForm()
                    End If
                    Me.bEnableEvents = True
                    Me.Cursor = Cursors.Default

                    Me.TempGridCheckMarkSelection.ClearSelection()
                    Me.SearchSimpleButton.PerformClick()
                End Try
            End If
        End Sub

#End Region

        Private Sub PendingCancellationsBarButtonItem_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs)
            ' //Validar: que este habilitado el evento
            If Me.bEnableEvents = True Then
                ' //Reglas del negocio
                Me.bEnableEvents = False
                Me.Cursor = Cursors.WaitCursor
                Dim waitSplashManager As DevExpress.XtraSplashScreen.SplashScreenManager = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(WinForms.WaitForm1), True, False)
                Try
                    waitSplashManager.ShowWaitForm()
                    waitSplashManager.SetWaitFormCaption("Espere un momento...")
                    waitSplashManager.SetWaitFormDescription("Cargando cancelaciones pendientes...")
                    MyBase.SetProgramMessage("Cancelaciones pendientes...")

                    If (waitSplashManager.IsSplashFormVisible) Then
                        waitSplashManager.CloseWaitForm()
                    End If

                    Dim _pApp As String = System.IO.Path.Combine(Environment.CurrentDirectory, "CancelaNET.exe")

                    Dim cmdLineArgs As New List(Of String) From {
                        gUsuario.Login, ' //First Argument is Login
                        "PCAND",
                        0
                    }
                    ' //Execute application; the password goes in the environment, off the command line
                    Dim startInfo As New ProcessStartInfo(_pApp, String.Join(" ", cmdLineArgs)) With {.UseShellExecute = False}
                    startInfo.EnvironmentVariables("CANCELANET_PASSWORD") = gUsuario.Password
                    Process.Start(startInfo)
                Catch ex As Exception
                    MessageBox.Show(String.Format("CancelacionesPendientesbarButtonItem_ItemClick: {0}", ex.Message), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    If waitSplashManager.IsSplashFormVisible Then
                        waitSplashManager.CloseWaitForm()
                    End If
                    MyBase.SetProgramMessage(String.Empty)
                    Me.Cursor = Cursors.Default
                    Me.bEnableEvents = True
                End Try
            End If
        End Sub

    End Class

End Namespace
