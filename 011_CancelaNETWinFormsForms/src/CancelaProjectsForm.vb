Imports System.Threading
Imports DevExpress.XtraSplashScreen
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.CoreFoundation.BusinessLogic
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms
Imports LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.Forms
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports Facturak = LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Partial Public Class CancelaProjectsForm
	Inherits eBookGeneralRibbonForm

	''' <summary>
	''' Accumulates, per issuer RFC, every UUID that a query on this form has reported in
	''' LastConsultedUUIDs. Each UUID appears at most once per RFC, and the shown code never clears
	''' it, so it grows across repeated queries.
	''' </summary>
	Private LoadedUUIDsDictionary As Dictionary(Of String, List(Of String))

	''' <summary>
	''' Supplies the list of projects (each with its ProjectId and RFC) that both query loops walk,
	''' and GeneralConfig.DataSource, which picks the auto-complete path and decides whether UUIDs
	''' are sent to AuditaNet.
	''' </summary>
	Private CancelacionConfigInfo As CLS_CancelacionConfig_Info
	''' <summary>
	''' Runs LoadPendientes on a new Thread after each query pass, so the grid is reloaded through
	''' this object rather than inline on the click handler.
	''' </summary>
	Private Callback As CLS_BackgroundCallBack
	Private gGeneralConfig As LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo
	Private ProjectId As String

#Region "Componentes"

	''' <summary>
	''' Shows the time of the last query ("Última consulta: ") after the first pass completes.
	''' </summary>
	Friend WithEvents LabelControlConsulta As DevExpress.XtraEditors.LabelControl
	Friend WithEvents FacturasGridControl As DevExpress.XtraGrid.GridControl
	Friend WithEvents FacturasGridView As DevExpress.XtraGrid.Views.Grid.GridView

#End Region

	''' <summary>
	''' Queries the SAT for pending cancellations, in two passes over every configured project. The
	''' first pass asks each project for pending answers. The second launches CancelaNET.exe for
	''' projects whose documents still lack a cancellation request date. Every early Return still
	''' runs the Finally block, so events are re-enabled and the table is refreshed even when
	''' nothing was queried.
	''' </summary>
	Private Sub ConsultarPendientesBarButtonItem_ItemClick(sender As Object,
		e As DevExpress.XtraBars.ItemClickEventArgs)
		' Guards against re-entry: while one handler runs, bEnableEvents is False and any further
		' click returns at once.
		If bEnableEvents = False Then
			Return
		End If

		bEnableEvents = False
		Cursor = Cursors.WaitCursor
		' Resets the automatic-run counter and the pending UUID text before any work. The Finally
		' block sets ContAuto back to 1 only when UUIDs were collected.
		ContAuto = 0
		EnviarUUID = String.Empty

		' The wait form is created here but not shown until after validation and confirmation. The
		' IsSplashFormVisible checks before that point therefore find nothing to close.
		Dim SplashScreenManager As New SplashScreenManager(Me, GetType(WaitForm1), True, False)

		Try
			Dim GeneralConfigBAL = New BusinessLayer.CLS_GeneralConfigBAL()

			' The module-level configuration is loaded only once and reused on later clicks. It
			' must be present before the confirmation message reads CFDIEnProduccion.
			If MOD_General.gGeneralConfig Is Nothing Then
				MOD_General.gGeneralConfig = GeneralConfigBAL.LoadGeneralConfiguracion

			End If
			' Maps each issuer RFC to the UUIDs selected for it. For example, rows (RFC A, u1),
			' (RFC A, u2), (RFC B, u3) give {A: [u1, u2], B: [u3]}. Only the Cliente type fills
			' it; for Proveedor it stays empty and is never read.
			Dim dic As New Dictionary(Of String, List(Of String))
			Dim uuidbyRFC As New List(Of String)
			If TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Cliente Then
				Dim tabla = TryCast(FacturasGridControl.DataSource, DataTable)
				' An empty or non-DataTable grid source ends the run with a message. In automatic
				' mode the message goes to BitProcessAutomatic instead of a dialog box.
				If tabla Is Nothing OrElse tabla.Rows.Count <= 0 Then
					If SplashScreenManager.IsSplashFormVisible Then
						SplashScreenManager.CloseWaitForm()
					End If
					If ProcessAuto Then
						BitProcessAutomatic("No hay cancelaciones pendientes.")
					Else
						MessageBox.Show("No hay cancelaciones pendientes.",
										"Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
					End If

					Return
				End If

				Dim list As New List(Of Integer)
				' Group rows are dropped, so only real document rows count as a selection.
				For Each index As Integer In FacturasGridView.GetSelectedRows
					If Not FacturasGridView.IsGroupRow(index) Then
						list.Add(index)
					End If
				Next
				If list.Count <= 0 Then
					If SplashScreenManager.IsSplashFormVisible Then
						SplashScreenManager.CloseWaitForm()
					End If
					If ProcessAuto Then
						BitProcessAutomatic("No ha seleccionado ninguna factura.")
					Else
						MessageBox.Show("No ha seleccionado ninguna factura.",
										"Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
					End If
					Return
				End If

				For Each index As Integer In list

					'Estatus 6 = En proceso de cancelación
					Dim EstatusCancelacion As Integer = CInt(FacturasGridView.GetRowCellValue(index, "EstatusCancelacion".ToUpper))
					Dim Serie As String = CStr(FacturasGridView.GetRowCellValue(index, "FolioSerie".ToUpper))
					Dim Folio As String = CStr(FacturasGridView.GetRowCellValue(index, "FolioNumber".ToUpper))
					Dim RFC As String = CStr(FacturasGridView.GetRowCellValue(index, "RFCEmisor".ToUpper))
					' The first selected row that is not in status 6 aborts the whole run. Rows
					' already grouped into dic are discarded and no query is made.
					If Not EstatusCancelacion = 6 Then
						If ProcessAuto Then
							BitProcessAutomatic($"El comprobante [Serie: {Serie}] [Folio: {Folio}] ya se encuentra cancelado o no se encuentra en proceso de cancelación.")
						Else
							MessageBox.Show($"El comprobante [Serie: {Serie}] [Folio: {Folio}] ya se encuentra cancelado o no se encuentra en proceso de cancelación.",
											"Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
						End If
						Return
					End If
					Dim UUID As String = FacturasGridView.GetRowCellValue(index, "UUID".ToUpper).ToString
					If dic.ContainsKey(RFC) Then
						dic(RFC).Add(UUID)
					Else
						dic.Add(RFC, New List(Of String) From {UUID})
					End If

				Next

			End If
			Dim ambiente As String
			If ProcessAuto = False Then
				' In production the warning gets no extra text. Otherwise a new line announces
				' test mode. Declining the Yes/No prompt returns before anything is queried.
				ambiente = If(MOD_General.gGeneralConfig.CFDIEnProduccion, "", vbCrLf & "la consulta se ejecutará en MODO PRUEBA")
				If MessageBox.Show($"¿Consultar las cancelaciones pendientes en el SAT?{vbCrLf}Advertencia!, este proceso puede consumir Folios. {ambiente}",
								   "Consulta SAT", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
					Return
				End If
			End If

			SplashScreenManager.ShowWaitForm()
			SplashScreenManager.SetWaitFormCaption("Espere un momento...")
			SplashScreenManager.SetWaitFormDescription("Consultando en el SAT.")
			SetProgramMessage("Consultando...")

			Dim ProjectofEmisor As New List(Of String)

			Dim Resultado As Boolean = False

			LOG("Consulta al PAC")
			' First pass. For Cliente, only projects whose RFC has selected UUIDs are queried; for
			' Proveedor, every project is queried. Each project has its own Try, so a failure is
			' reported and the loop moves on to the next project.
			For Each ProjectConfiguration In CancelacionConfigInfo.ProjectsConfig
				Try
					If TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Cliente AndAlso Not dic.ContainsKey(ProjectConfiguration.RFC) Then Continue For
					' The connection is switched and Project is set before the cancellation object
					' for this iteration is created and configured.
					ChangeConfig99Connection(ProjectConfiguration.ProjectId)
					Project = ProjectConfiguration.ProjectId
					LOG(ProjectConfiguration.ProjectId.ToString)

					Dim cancelar = New CLS_CancelacionCFDI()
					InstanceCancelacionCFDI(cancelar)

					Select Case TipoPendiente
						Case CLS_FacturasCancelacion_Info.eTipoCancelacion.Cliente
							' isFacturak chooses between the library's query method and the form's
							' own method of the same name. Both receive only this RFC's UUID list
							' from dic.
							If isFacturak Then
								Resultado = cancelar.ConsultarRespuestasPendientesDeClientes(0, ProjectofEmisor,
																							 dic(ProjectConfiguration.RFC), True, Nothing)
							Else
								Resultado = ConsultarRespuestasPendientesDeClientes(0, ProjectofEmisor, dic(ProjectConfiguration.RFC), True)
							End If

						Case CLS_FacturasCancelacion_Info.eTipoCancelacion.Proveedor

							Resultado = cancelar.ConsultarRespuestasPendientesAProveedores(ProjectofEmisor, True)
							' With no DataSource configured, the cancellation object completes the
							' document data itself. Otherwise the form's own routine does it,
							' using that DataSource.
							If String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.DataSource) Then
								cancelar.AutoCompletarInformacionComprobantes()
							Else
								AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
							End If

					End Select

					If cancelar.LastConsultedUUIDs IsNot Nothing Then
						For Each uuid As String In cancelar.LastConsultedUUIDs
							' Merges the UUIDs just reported into the per-RFC store, skipping ones
							' already present. For example, an existing [u1] plus reported [u1,
							' u2] becomes [u1, u2].
							If Me.LoadedUUIDsDictionary.ContainsKey(ProjectConfiguration.RFC) Then
								If Not Me.LoadedUUIDsDictionary(ProjectConfiguration.RFC).Contains(uuid) Then
									Me.LoadedUUIDsDictionary(ProjectConfiguration.RFC).Add(uuid)
								End If
							Else
								Me.LoadedUUIDsDictionary.Add(ProjectConfiguration.RFC, New List(Of String) From {uuid})
							End If
						Next
					End If


				Catch ex As Exception
					If ProcessAuto Then
						BitProcessAutomatic($"Ocurrio un conflicto al consultar con el PAC. ProjectId:{ProjectConfiguration.ProjectId}  RFC: {ProjectConfiguration.RFC}  Error: {ex.Message}")
					Else
						MessageBox.Show($"Ocurrio un conflicto al consultar con el PAC. ProjectId:{ProjectConfiguration.ProjectId}  RFC: {ProjectConfiguration.RFC}  Error: {ex.Message}",
									"Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
					End If
				End Try
			Next

			' Reloads the pending list in the background. The argument is True only when the
			' current type is Proveedor.
			Callback.RunMethod(New Thread(Sub() Me.LoadPendientes(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Proveedor)))

			FacturasGridView.BestFitColumns()

			' GetLastVerify supplies the timestamp text shown after the first pass.
			LabelControlConsulta.Text = "Última consulta: " & GetLastVerify
			If SplashScreenManager.IsSplashFormVisible Then
				SplashScreenManager.CloseWaitForm()
			End If

			'Opcion que lanza el proceso
			'INICIO 4.0.2.8

			For Each ProjectConfiguration In CancelacionConfigInfo.ProjectsConfig
				' Second pass. It runs over every project regardless of type, switching the
				' connection and Project first, as in the first pass.
				ChangeConfig99Connection(ProjectConfiguration.ProjectId)
				Project = ProjectConfiguration.ProjectId
				Try
					Dim ComprobantesBL As New CLS_ComprobantesACancelar_BAL

					' The external process is started only when this project has documents to
					' cancel that lack a cancellation request date. Otherwise only a log line is
					' written.
					If ComprobantesBL.ComprobantesACancelarSinFechaDeSolicitudDeCancelacion() = True Then
						LOG($"Iniciando Proceso de consulta. ProjectId:{ProjectConfiguration.ProjectId}  RFC: {ProjectConfiguration.RFC}")
						Using p As New Process
						p.StartInfo.FileName = "CancelaNET.exe"
						p.StartInfo.UseShellExecute = False
						' The password reaches the child process through the CANCELANET_PASSWORD
						' environment variable. The argument list carries the quoted login, the
						' fixed token, 1, the ProjectId and 1 or 0 for automatic mode.
						p.StartInfo.EnvironmentVariables("CANCELANET_PASSWORD") = gUsuario.Password
						p.StartInfo.Arguments = $"""{gUsuario.Login}"" PCAMWSCM 1 {ProjectConfiguration.ProjectId} {If(ProcessAuto = True, 1, 0)} "
						p.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
						p.Start()
						BitProcessAutomatic($"Iniciando Proceso de consulta. ProjectId:{ProjectConfiguration.ProjectId}  RFC: {ProjectConfiguration.RFC}")
						' Blocks this handler until the child exits, so projects are processed one
						' at a time. Auto-completion runs only after the child has finished.
						p.WaitForExit()
						End Using
						AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
					Else
						LOG($"Las fechas de Solicitud de Cancelacion del ProjectId{ProjectConfiguration.ProjectId} RFC{ProjectConfiguration.RFC} ")
					End If

				Catch ex As Exception
					LOG($"Ocurrio un conflicto. ProjectId:{ProjectConfiguration.ProjectId}  RFC: {ProjectConfiguration.RFC}")
					If ProcessAuto = True Then
						BitProcessAutomatic($"Ocurrio un conflicto. ProjectId:{ProjectConfiguration.ProjectId}  RFC: {ProjectConfiguration.RFC}  Error: {ex.Message}")
						' In automatic mode a failure requests the form's closing.
						Close()
					Else
						MessageBox.Show($"Ocurrio un conflicto. ProjectId:{ProjectConfiguration.ProjectId}  RFC: {ProjectConfiguration.RFC}  Error: {ex.Message}",
										"Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
					End If
				End Try
			Next
			'FIN 4.0.2.8
			Callback.RunMethod(New Thread(Sub() Me.LoadPendientes(True)))
			If SplashScreenManager.IsSplashFormVisible Then
				SplashScreenManager.CloseWaitForm()
			End If

			If ProcessAuto Then
				BitProcessAutomatic("Consulta SAT realizada correctamente.")
				Me.Close()
			Else
				MessageBox.Show("Consulta SAT realizada correctamente.",
							"Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
			End If

		Catch ex As Exception
			' Any failure outside the per-project handlers lands here. The wait form is closed
			' first so the message is not hidden behind it.
			If SplashScreenManager.IsSplashFormVisible Then
				SplashScreenManager.CloseWaitForm()
			End If

			If ProcessAuto Then
				BitProcessAutomatic("Ocurrio un error:  " & ex.Message)
				Me.Close()
			Else
				MessageBox.Show(ex.Message,
				"Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

			End If


		Finally

			' UUIDs gathered in ProjectandUUIDs are sent to AuditaNet, one call per key and value,
			' only when the DataSource is "AUDITANET" in any letter case. The collection is
			' cleared and ContAuto set to 1 whenever it had entries.
			If Not Me.ProjectandUUIDs.Count <= 0 Then
				If CancelacionConfigInfo.GeneralConfig.DataSource.ToUpper = "AUDITANET" Then
					For Each item As KeyValuePair(Of String, String) In Me.ProjectandUUIDs
						EnviarUUIDAuditaNEt(item.Key, item.Value)

					Next
				End If

				Me.ProjectandUUIDs.Clear()
				Me.ContAuto = 1
			End If
			' Runs on every exit path, including validation failures and a declined confirmation.
			' The cursor, program message and event guard are restored after it.
			ActualizarTabla()
			If SplashScreenManager.IsSplashFormVisible Then
				SplashScreenManager.CloseWaitForm()
			End If

			SetProgramMessage(String.Empty)
			Cursor = Cursors.Default
			bEnableEvents = True
		End Try
	End Sub

	''' <summary>
	''' Opens the printed format of exactly one selected document. Zero or several non-group rows
	''' are rejected with a message before the wait form is shown.
	''' </summary>
	Private Sub VerPDFBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)

		If bEnableEvents = False Then
			Return
		End If
		bEnableEvents = False
		Cursor = Cursors.WaitCursor

		Dim SplashScreenManager As New SplashScreenManager(Me, GetType(WaitForm1), True, False)

		Try


			SetProgramMessage("Intentando visualizar la factura...")

			Dim list As New List(Of Integer)
			For Each rowIndex As Integer In FacturasGridView.GetSelectedRows
				If Not FacturasGridView.IsGroupRow(rowIndex) Then
					list.Add(rowIndex)
				End If
			Next
			If list.Count <= 0 Then
				If SplashScreenManager.IsSplashFormVisible Then
					SplashScreenManager.CloseWaitForm()
				End If
				MessageBox.Show("No se ha seleccionado ninguna factura para visualizar.",
								"Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
				Return
			End If
			If list.Count > 1 Then
				If SplashScreenManager.IsSplashFormVisible Then
					SplashScreenManager.CloseWaitForm()
				End If
				MessageBox.Show("Debe seleccionar solo una factura para visualizar.",
								"Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
				Return
			End If

			SplashScreenManager.ShowWaitForm()
			SplashScreenManager.SetWaitFormCaption("Espere un momento...")
			SplashScreenManager.SetWaitFormDescription("Cargando Formato...")

			Dim index As Integer = list(0)
			Dim UUID As String = CStr(FacturasGridView.GetRowCellValue(index, "UUID".ToUpper))
			Dim ComprobanteBookId As String = CStr(FacturasGridView.GetRowCellValue(index, "ComprobanteBookId".ToUpper))
			' The RFC that selects the connection comes from the issuer column for Cliente and
			' from the receiver column otherwise.
			Dim RFC As String = CStr(FacturasGridView.GetRowCellValue(index,
																	 If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Cliente, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper)))
			' The connection is switched by RFC before the general configuration is loaded, so
			' IdGuardataProject is read after the switch. The local gGeneralConfig hides the form
			' field of the same name.
			ChangeConfig99ConnectionByRFC(RFC)

			Dim gGeneralConfig = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL().LoadGeneralConfiguracion

			Dim Modules = New Dictionary(Of MOD_Funciones.eCFDModules, Integer)
			' The module map always holds only the Guardata project id. The module argument to
			' VerFormato is Guardata for Cliente and Cancelanet otherwise.
			Modules.Add(MOD_Funciones.eCFDModules.Guardata, gGeneralConfig.IdGuardataProject)

			' The wait form is closed before VerFormato runs, so the format display is not covered
			' by it.
			If SplashScreenManager.IsSplashFormVisible Then
				SplashScreenManager.CloseWaitForm()
			End If
			MOD_Funciones.VerFormato(Modules, UUID, ComprobanteBookId, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Cliente, MOD_Funciones.eCFDModules.Guardata, MOD_Funciones.eCFDModules.Cancelanet), True)


		Catch ex As Exception
			If SplashScreenManager.IsSplashFormVisible Then
				SplashScreenManager.CloseWaitForm()
			End If

			MessageBox.Show($"VerPDFBarButtonItem_ItemClick: {ex.Message}",
							"Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
		Finally

			If SplashScreenManager.IsSplashFormVisible Then
				SplashScreenManager.CloseWaitForm()
			End If

			SetProgramMessage(String.Empty)

			bEnableEvents = True
			Cursor = Cursors.Default
		End Try
	End Sub

	''' <summary>
	''' Shows the XML of exactly one selected document in a modal viewer. Unlike the PDF handler,
	''' the wait form appears before the selection is checked, so each rejection path closes it
	''' first.
	''' </summary>
	Private Sub VerXmlBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)

		If bEnableEvents = False Then
			Return
		End If
		bEnableEvents = False

		Me.Cursor = Cursors.WaitCursor

		Dim SplashScreenManager As New SplashScreenManager(Me, GetType(WaitForm1), True, False)

		Try

			SplashScreenManager.ShowWaitForm()
			SplashScreenManager.SetWaitFormCaption("Espere un momento...")
			SplashScreenManager.SetWaitFormDescription("Cargando Xml del comprobante...")

			SetProgramMessage("Cargando Xml...")
			Dim list As New List(Of Integer)
			For Each rowIndex As Integer In FacturasGridView.GetSelectedRows
				If Not FacturasGridView.IsGroupRow(rowIndex) Then
					list.Add(rowIndex)
				End If
			Next
			If list.Count <= 0 Then
				If SplashScreenManager.IsSplashFormVisible Then
					SplashScreenManager.CloseWaitForm()
				End If
				MessageBox.Show("No se ha seleccionado ninguna factura para visualizar.",
							   "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
				Return
			End If
			If list.Count > 1 Then
				If SplashScreenManager.IsSplashFormVisible Then
					SplashScreenManager.CloseWaitForm()
				End If
				MessageBox.Show("Debe seleccionar solo una factura para visualizar",
							   "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
				Return
			End If


			Dim index As Integer = list(0)
			' The RFC column depends on the pending type, as in the PDF handler. The switch by RFC
			' happens before the general configuration is loaded.
			Dim RFC As String = CStr(FacturasGridView.GetRowCellValue(index, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Cliente, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper)))
			Dim UUID As String = CStr(FacturasGridView.GetRowCellValue(index, "UUID".ToUpper))
			' CInt on an empty cell throws. The Catch below then shows the error with the
			' handler's name as a prefix.
			Dim ComprobanteBookId As Integer = CInt(FacturasGridView.GetRowCellValue(index, "ComprobanteBookId".ToUpper))
			ChangeConfig99ConnectionByRFC(RFC)

			Dim gGeneralConfig = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL().LoadGeneralConfiguracion

			' GetXml receives the same module map and the same Guardata-or-Cancelanet choice that
			' the PDF handler passes to VerFormato.
			Dim Xml As String = GetXml(New Dictionary(Of MOD_Funciones.eCFDModules, Integer) From
							   {{MOD_Funciones.eCFDModules.Guardata, gGeneralConfig.IdGuardataProject}},
							   UUID, ComprobanteBookId, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Cliente, MOD_Funciones.eCFDModules.Guardata, MOD_Funciones.eCFDModules.Cancelanet), True)


			' Closed before ShowDialog, which blocks until the viewer closes. Otherwise the wait
			' form would stay up for the whole time the viewer is open.
			If SplashScreenManager.IsSplashFormVisible Then
				SplashScreenManager.CloseWaitForm()
			End If

			Dim xmlView As Form = New CfdXmlViewForm(New CLS_ComprobanteInfo With {.CFDXML = Xml})

			xmlView.StartPosition = FormStartPosition.CenterParent
			xmlView.ShowDialog()

		Catch ex As Exception
			If SplashScreenManager.IsSplashFormVisible Then
				SplashScreenManager.CloseWaitForm()
			End If
			MessageBox.Show($"VerXmlBarButtonItem_ItemClick: {ex.Message}",
							"Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
		Finally
			If SplashScreenManager.IsSplashFormVisible Then
				SplashScreenManager.CloseWaitForm()
			End If
			SetProgramMessage(String.Empty)

			Me.Cursor = Cursors.Default
			bEnableEvents = True
		End Try
	End Sub

	''' <summary>
	''' Shows the cancellation acknowledgement XML of exactly one selected document. It follows the
	''' XML handler step for step, but fetches the text with GetAcuseCancelado.
	''' </summary>
	Private Sub VerAcuseXmlBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
		If bEnableEvents = False Then
			Return
		End If

		bEnableEvents = False
		Cursor = Cursors.WaitCursor

		Dim SplashScreenManager As New SplashScreenManager(Me, GetType(WaitForm1), True, False)

		Try
			SplashScreenManager.ShowWaitForm()
			SplashScreenManager.SetWaitFormCaption("Espere un momento...")
			SplashScreenManager.SetWaitFormDescription("Cargando Acuse Xml...")
			SetProgramMessage("Cargando Acuse Xml")

			Dim list As New List(Of Integer)
			For Each rowIndex As Integer In FacturasGridView.GetSelectedRows
				If Not FacturasGridView.IsGroupRow(rowIndex) Then
					list.Add(rowIndex)
				End If
			Next
			If list.Count <= 0 Then
				If SplashScreenManager.IsSplashFormVisible Then
					SplashScreenManager.CloseWaitForm()
				End If
				MessageBox.Show("No se ha seleccionado ninguna factura para visualizar el acuse de cancelación",
							   "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
				Return
			End If
			If list.Count > 1 Then
				If SplashScreenManager.IsSplashFormVisible Then
					SplashScreenManager.CloseWaitForm()
				End If
				MessageBox.Show("Debe seleccionar solo una factura para visualizar el acuse de cancelación",
							   "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
				Return
			End If

			Dim index As Integer = list(0)
			Dim RFC As String = CStr(FacturasGridView.GetRowCellValue(index, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Cliente, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper)))
			Dim UUID As String = CStr(FacturasGridView.GetRowCellValue(index, "UUID".ToUpper))
			Dim ComprobanteBookId As Integer = CInt(FacturasGridView.GetRowCellValue(index, "ComprobanteBookId".ToUpper))
			' The connection is switched to the row's RFC before the configuration and the
			' acknowledgement are loaded.
			ChangeConfig99ConnectionByRFC(RFC)

			Dim gGeneralConfig = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL().LoadGeneralConfiguracion

			Dim Xml As String = GetAcuseCancelado(New Dictionary(Of MOD_Funciones.eCFDModules, Integer) From
												  {{MOD_Funciones.eCFDModules.Guardata, gGeneralConfig.IdGuardataProject}},
												  UUID, ComprobanteBookId, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Cliente, MOD_Funciones.eCFDModules.Guardata, MOD_Funciones.eCFDModules.Cancelanet), True)

			If SplashScreenManager.IsSplashFormVisible Then
				SplashScreenManager.CloseWaitForm()
			End If

			' The acknowledgement text is wrapped as the CFDXML of a new document object, so the
			' same viewer used for document XML can display it.
			Dim xmlView As Form = New CfdXmlViewForm(New CLS_ComprobanteInfo With {.CFDXML = Xml})

			xmlView.StartPosition = FormStartPosition.CenterParent
			xmlView.ShowDialog()

		Catch ex As Exception
			If SplashScreenManager.IsSplashFormVisible Then
				SplashScreenManager.CloseWaitForm()
			End If
			MessageBox.Show($"VerAcuseXmlBarButtonItem_ItemClick: {ex.Message}",
							"Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
		Finally
			' Repeats the close check on every exit path, then restores the message, cursor and
			' event guard so later clicks are accepted again.
			If SplashScreenManager.IsSplashFormVisible Then
				SplashScreenManager.CloseWaitForm()
			End If
			SetProgramMessage(String.Empty)

			Me.Cursor = Cursors.Default
			bEnableEvents = True
		End Try
	End Sub

End Class
