' Loads the receipts grid and shows the XML of one selected receipt. Both handlers use the
' bEnableEvents flag to block re-entry. Each disables the buttons and shows the splash while its
' work runs on a thread pool task, and restores all three in Finally. The search binds data in the
' background, then groups the grid by issuer or receiver according to TipoComprobante and restores
' the saved layout. The XML view reads the RFC, UUID and book id from the selected row, switches
' the config connection to that RFC, fetches the XML from the configured data source and shows it
' in a modal viewer, then switches back to ProjectCode.
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraGrid.Menu
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects

Partial Public Class CancellationForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    Private Async Sub SearchSimpleButton_Click(sender As System.Object, e As System.EventArgs) Handles SearchSimpleButton.Click

        ' A click that arrives while a handler is already running is dropped. The flag is reset
        ' only in Finally, so every exit path re-arms it.
        If bEnableEvents = False Then
            Exit Sub
        End If
        bEnableEvents = False

        Try
            EnableButtons(False)
            splash.Show("Espere un momento.", "Cargando datos...")

            ' BindGridData runs off the UI thread so the splash stays responsive, and the await
            ' resumes on the UI thread before the grid is touched below.
            Await Task.Run(AddressOf BindGridData)

            If Me.ComprobantesGridView Is Nothing AndAlso
                Me.ComprobantesGridView.RowCount = 0 AndAlso
                Me.CancelacionConfigInfo.ProjectsConfig.Count = 1 Then
                Exit Try
            End If

            ' Type 0 groups by issuer and type 1 by receiver, and any other value leaves grouping
            ' unchanged. GroupIndex 0 makes that column the outermost group level.
            If TipoComprobante = 0 Then
                EmisorGridColumn.Group()
                EmisorGridColumn.Visible = True
                EmisorGridColumn.GroupIndex = 0
            ElseIf TipoComprobante = 1 Then
                ReceptorGridColumn.Group()
                ReceptorGridColumn.Visible = True
                ReceptorGridColumn.GroupIndex = 0
            End If

            ' Failures while restoring the layout are swallowed, so a bad saved layout cannot
            ' abort a search that has already loaded data. The layout is keyed by form name and
            ' TipoComprobante, so each type keeps its own.
            Try
                Dim o_CLS_xtra As New LORVAVEX.MINETRA.WinForms.Common.Classes.CLS_xtraGridControl
                o_CLS_xtra.RestoreDevexpressLayout(Me.Name, TipoComprobante, Me.ComprobantesGridView)
                If Me.TipoComprobante = 1 Then
                    HideColumns()
                End If
            Catch ex As Exception
            End Try

            ' Expanding after the restore shows every data row even if the saved layout had its
            ' groups collapsed.
            ComprobantesGridView.ExpandAllGroups()

        Catch ex As Exception
            ' Hiding the splash first keeps it from covering the message box, and hiding it again
            ' in Finally has no further effect.
            splash.Hide()
            MessageBox.Show(String.Format("SearchSimpleButton_Click: {0}", ex.Message), "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            EnableButtons(True)
            splash.Hide()
            bEnableEvents = True
        End Try

    End Sub

    Private Async Sub XmlBarButtonItem_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles XmlBarButtonItem.ItemClick

        If bEnableEvents = False Then
            Exit Sub
        End If
        bEnableEvents = False

        Try

            EnableButtons(False)
            splash.Show("Espere un momento.", "Cargando XML del comprobante...")
            SetProgramMessage("Cargando Xml...")

            Dim RFC As String
            Dim UUID As String
            Dim ComprobanteBookId As Integer

            Dim comprobantesIDs As New List(Of Integer)

            ' GetSelectedRows returns row handles, and group rows can be among them. Only data row
            ' handles are kept, so the list holds handles, not receipt ids.
            For Each rIndex As Integer In ComprobantesGridView.GetSelectedRows()
                If ComprobantesGridView.IsGroupRow(rIndex) = False Then
                    comprobantesIDs.Add(rIndex)
                End If
            Next

            ' Exactly one data row must be selected. Exit Try still runs Finally, which resets the
            ' flag and the buttons.
            If comprobantesIDs.Count <= 0 Then
                splash.Hide()
                MessageBox.Show("No se ha seleccionado ninguna factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Try
            ElseIf comprobantesIDs.Count > 1 Then
                splash.Hide()
                MessageBox.Show("Debe seleccionar solo una factura para visualizar", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Try
            End If

            Dim rowId As Integer = comprobantesIDs(0)

            ' Grid values are read on the UI thread before the task starts, and the lambda only
            ' captures these locals. The RFC column follows the grouping rule: the issuer column
            ' for type 0, the receiver column for any other value.
            RFC = CStr(ComprobantesGridView.GetRowCellValue(rowId, If(TipoComprobante = 0, "RFCEmisor", "RFCReceptor")))
            UUID = CStr(ComprobantesGridView.GetRowCellValue(rowId, "UUID"))
            ComprobanteBookId = CInt(ComprobantesGridView.GetRowCellValue(rowId, "ComprobanteBookId"))

            Await Task.Run(
                Sub()
                    Try
                        ' The connection is switched before the general configuration is loaded,
                        ' so the Guardata project id comes from the database selected for this
                        ' RFC.
                        ChangeConfig99ConnectionByRFC(RFC)
                        Dim generalConfigInfo = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL().LoadGeneralConfiguracion()
                        Dim projectIds = New Dictionary(Of MOD_Funciones.eCFDModules, Integer)

                        ' Only the Guardata entry is filled, and the same dictionary is passed
                        ' whichever module is chosen below.
                        projectIds.Add(MOD_Funciones.eCFDModules.Guardata, generalConfigInfo.IdGuardataProject)

                        Dim dataSource = CancelacionConfigInfo.GeneralConfig.DataSource

                        If String.IsNullOrWhiteSpace(dataSource) Then
                            ShowMessageBox("No se ha configurado el origen de datos, por tal motivo no es posible visualizar el XML.",
                                          "Información",
                                          MessageBoxButtons.OK,
                                          MessageBoxIcon.Information)
                        Else

                            Dim cfdXML As String = String.Empty

                            ' ToUpper makes the match case-insensitive, and both AUDITANET and SAT
                            ' read from AuditaNet. A value that matches no case leaves cfdXML
                            ' empty, and the viewer still opens with it.
                            Select Case dataSource.ToUpper
                                Case "AUDITANET",
                                     "SAT"
                                    cfdXML = CancelaNET.MOD_Funciones.GetXml(projectIds, UUID, ComprobanteBookId, MOD_Funciones.eCFDModules.AuditaNet, True)
                                Case "GUARDATA"
                                    cfdXML = CancelaNET.MOD_Funciones.GetXml(projectIds, UUID, ComprobanteBookId, MOD_Funciones.eCFDModules.Guardata, True)
                                Case "VALIDANET"
                                    cfdXML = CancelaNET.MOD_Funciones.GetXml(projectIds, UUID, ComprobanteBookId, MOD_Funciones.eCFDModules.ValidaNet, True)
                                Case "FACTURAK"
                                    cfdXML = CancelaNET.MOD_Funciones.GetXml(projectIds, UUID, ComprobanteBookId, MOD_Funciones.eCFDModules.Facturak, True)
                            End Select

                            ' This lambda runs on a pool thread, so the splash and the viewer are
                            ' reached through Invoke. Invoke is synchronous, so the task waits
                            ' here until the modal dialog closes.
                            Me.splash.Invoke(New Action(Sub() Me.splash.Hide()))

                            Me.Invoke(New Action(Sub()
                                                     Dim v_frm As Form = New xFEC750010(New CLS_ComprobanteInfo With {.CFDXML = cfdXML})
                                                     v_frm.StartPosition = FormStartPosition.CenterParent
                                                     v_frm.ShowDialog()
                                                 End Sub))
                        End If

                    Catch ex As Exception
                        ShowMessageBox(String.Format("Sucedió el siguiente conflicto al tratar de cargar el XML: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Finally
                        ' This switches back to this form's project database after the dialog
                        ' closes, after the missing data source message, or after an error.
                        ChangeConfig99Connection(ProjectCode)
                    End Try
                End Sub)

            ' This runs on the UI thread after the task completes, so the next XML request starts
            ' from an empty selection.
            ComprobantesGridView.ClearSelection()

        Catch ex As Exception
            MessageBox.Show(String.Format("XmlBarButtonItem_ItemClick: {0}", ex.Message), "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            bEnableEvents = True
            splash.Hide()
            EnableButtons(True)
            SetProgramMessage(String.Empty)
        End Try

    End Sub

End Class
