' Handles the invoice grid on the CFDI cancellation form: it fills unbound tax columns, prints the
' voucher report for the checked rows, saves their XML and PDF files to a folder the user picks,
' toggles grid filtering and search, exports to Excel, colors rows by cancellation state, and
' checks a single selection before cancellation. Every button handler reads the checked rows from
' TempGridCheckMarkSelection and turns them into CLS_gMaestraInfo objects through
' GetMaestraFromGrid. The shared bEnableEvents flag is cleared while a handler runs, so clicks
' that arrive during that time are ignored. Printing and PDF export insert a temporary QR code
' record under key 99 before rendering and delete it afterward.
Imports LORVAVEX
Imports LORVAVEX.MINETRA
Imports LORVAVEX.MINETRA.WinForms.eBook
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Views.Base
Imports LORVAVEX.MINETRA.WinForms.Common
Imports eFacturasCore.BusinessLayer
Imports Crystal = CrystalDecisions.CrystalReports.Engine
Imports System.Text.RegularExpressions

Namespace Forms
Partial Public Class CfdiCancellationForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    ''' <summary>
    ''' Two lookup objects of the same type; the XML download asks the first one and falls back to
    ''' the second when the first returns blank XML.
    ''' </summary>
    Dim m_gMaestraBAL As Satelites.Guardata.Core.BusinessLayer.CLS_gMaestraBAL
    Dim m_gmaestraGuardataBAL As Satelites.Guardata.Core.BusinessLayer.CLS_gMaestraBAL

    ''' <summary>
    ''' Supplies the checked rows for every bulk action; each handler does nothing when it is
    ''' Nothing or has no rows checked.
    ''' </summary>
    Dim TempGridCheckMarkSelection As LORVAVEX.MINETRA.WinForms.Common.GridCheckBoxRowSelector
    ''' <summary>
    ''' Tax amounts per invoice, queried by invoice ID and tax name (IMP column) to fill the unbound
    ''' columns.
    ''' </summary>
    Dim dtFacturasImpuestos As DataTable
    ''' <summary>
    ''' Field names of the unbound tax columns; only these columns get values from
    ''' dtFacturasImpuestos.
    ''' </summary>
    Dim columnasNuevas As List(Of String)
    ''' <summary>
    ''' Set just before the read-only cancellation dialog opens for an invoice that is already
    ''' cancelled.
    ''' </summary>
    Dim gMaestraSATBAL As Satelites.AuditaNET.Core.BusinessLayer.CLS_gMaestraSAT_BAL

    ''' <summary>
    ''' OutputNameFormat is passed to GetMaestraOutputFileName to name saved files; the two report
    ''' names are resolved with CLS_ReportBAL.GetReport.
    ''' </summary>
    Private OutputNameFormat, ReportNameComprobante, ReportNameRecibo As String

    Friend WithEvents splashScreenManager1 As DevExpress.XtraSplashScreen.SplashScreenManager
    Friend WithEvents ImportGrid2Control1 As DevExpress.XtraGrid.GridControl
    Private WithEvents CanceladoPagoGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Private WithEvents CanceladoNCGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ImportGrid1View As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents IsCancelledGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Private WithEvents EstatusCancelaciongridColumn As DevExpress.XtraGrid.Columns.GridColumn
    ''' <summary>
    ''' Fiscal year being viewed; ValidateSelection compares its text with the current year.
    ''' </summary>
    Friend WithEvents AnioSpinEdit As DevExpress.XtraEditors.SpinEdit

    ''' <summary>
    ''' Fills unbound tax cells on request, for reads only. Example: row ID 42 with column "IVA "
    ''' builds the filter "ID= 42 AND IMP='IVA'". The first matching IMPORTE is turned into a string
    ''' and then a decimal. If nothing matches, the cell keeps no value.
    ''' </summary>
    Private Sub ImportGrid1View_CustomUnboundColumnData(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDataEventArgs)
        If columnasNuevas.Contains(e.Column.FieldName) Then
            If e.IsGetData Then
                Dim gMaestraInfo As Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo = e.Row
                If gMaestraInfo IsNot Nothing Then
                    Dim impuestos As DataRow() = dtFacturasImpuestos.Select("ID= " & gMaestraInfo.ID & " AND IMP='" & e.Column.FieldName.Trim & "'")
                    If impuestos.Count > 0 Then
                        e.Value = Convert.ToDecimal(impuestos(0)("IMPORTE").ToString)
                    End If
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Prints one report for all checked rows, passing their IDs joined by commas as the single
    ''' parameter. Example: IDs 5, 9 and 12 give "5,9,12". A QR code is prepared only for the first
    ''' checked row, and the selection is cleared after the report runs.
    ''' </summary>
    Private Sub VerPrintFormatBarButtonItem_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs)
        ' Re-entry guard: the flag stays False until the Finally block, so repeated clicks during
        ' printing are ignored.
        If bEnableEvents = True Then
            bEnableEvents = False
            Cursor = Cursors.WaitCursor
            Dim Report As CLS_Report
            Try
                If Not TempGridCheckMarkSelection Is Nothing Then
                    If TempGridCheckMarkSelection.SelectedCount > 0 Then

                        Dim gMaestraInfo As Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo = GetMaestraFromGrid(TempGridCheckMarkSelection.GetSelectedRow(0))
                        Dim reportInfo As CoreFoundation.eBook.EntityObjects.CLS_ReportInfo = (New CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL).GetReport(ReportNameComprobante)
                        If reportInfo Is Nothing Then
                            Throw New Exception("No se ha encontrado el reporte.")
                        End If
                        Dim Parameters As New ArrayList
                        Dim ids As String = String.Empty
                        ' Builds the ID list without a leading comma. The first ID starts the
                        ' string, and each later one is appended as "{previous},{id}".
                        For index = 0 To TempGridCheckMarkSelection.SelectedCount - 1
                            gMaestraInfo = GetMaestraFromGrid(TempGridCheckMarkSelection.GetSelectedRow(index))
                            If String.IsNullOrEmpty(ids) Then
                                ids = gMaestraInfo.ID.ToString
                            Else
                                ids = String.Format("{0},{1}", ids, gMaestraInfo.ID)
                            End If
                        Next

                        Parameters.Add(ids)

                        Report = New CLS_Report
                        Report.connectionString = PROCNASA.GLOBAL.CONFIG.SystemConnectionString


                        Dim qRbal As New Satelites.Guardata.Core.BusinessLayer.CLS_QRCodeBAL()
                        ' The loop left gMaestraInfo pointing at the last checked row, so it is
                        ' reset to the first row. The QR code insert and the later delete both use
                        ' the first row.
                        gMaestraInfo = GetMaestraFromGrid(TempGridCheckMarkSelection.GetSelectedRow(0))


                        ' The same key 99 is used to insert and to delete the QR record, so both
                        ' calls must keep it identical.
                        Dim id As Integer = 99
                        Dim entity As Satelites.Guardata.Core.EntityObjects.CLS_gComprobanteInfo =
                            New Satelites.AuditaNET.Core.BusinessLayer.CLS_gComproanteSAT_BAL().GetEntityObject(gMaestraInfo.ID)
                        ' Without a voucher entity no QR code is inserted, but the delete in the
                        ' Finally block still runs for that key.
                        If Not entity Is Nothing Then
                            With qRbal
                                .BuildAndInsertQRCode(id, gMaestraInfo.ID, gMaestraInfo.Total, gMaestraInfo.TipoDeCambio, gMaestraInfo.VersionCFDI, entity.SelloCFD, gMaestraInfo.RFCEmisor, gMaestraInfo.RFCReceptor,
                                                      gMaestraInfo.uuid, 2)
                            End With
                        End If

                        ' The Finally block removes the temporary QR record even when
                        ' PerformReport throws. The exception then reaches the outer Catch.
                        Try
                            Report.PerformReport(reportInfo.Id, Parameters, 0)
                        Finally
                            qRbal.DeleteQRCode(id, gMaestraInfo.ID)
                        End Try

                        TempGridCheckMarkSelection.ClearSelection()
                    End If
                End If
            Catch ex As Exception
                ' The stack trace is added to the message text of any failure shown here.
                MessageBox.Show(ex.Message + Environment.NewLine + ex.StackTrace, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Finally
                bEnableEvents = True
                Cursor = Cursors.Default
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Saves each checked invoice's XML into a folder. The save dialog is used only to choose a
    ''' directory; the placeholder file name is thrown away. A failure on one row does not stop the
    ''' others. Because errorOutput is overwritten, only the last failure's message is raised once
    ''' the loop ends.
    ''' </summary>
    Private Sub DownloadXMLBarButtonItem_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs)
        If bEnableEvents = True Then
            bEnableEvents = False
            Cursor = Cursors.WaitCursor
            Try
                Dim errorOutput As String = ""
                Dim gMaestraSAT As New Satelites.AuditaNET.Core.BusinessLayer.CLS_gMaestraSAT_BAL
                If Not TempGridCheckMarkSelection Is Nothing Then
                    If TempGridCheckMarkSelection.SelectedCount > 0 Then
                        Dim destPath As String = ""
                        Dim oSave As New SaveFileDialog
                        oSave.FileName = "Save Here"
                        ' If the dialog is cancelled, destPath stays empty and the method returns
                        ' without writing or showing anything.
                        If oSave.ShowDialog = DialogResult.OK Then
                            destPath = IO.Path.GetDirectoryName(oSave.FileName)
                        End If
                        If Not String.IsNullOrEmpty(destPath) Then
                            For index = 0 To TempGridCheckMarkSelection.SelectedCount - 1
                                Dim gMaestraInfo As Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo = GetMaestraFromGrid(TempGridCheckMarkSelection.GetSelectedRow(index))
                                If Not gMaestraInfo Is Nothing Then
                                    Try
                                        gMaestraInfo.XML = m_gMaestraBAL.GetGenericXML(gMaestraInfo.uuid)
                                        ' Fallback source when the first lookup gives Nothing,
                                        ' empty or whitespace-only XML.
                                        If String.IsNullOrWhiteSpace(gMaestraInfo.XML) Then
                                            gMaestraInfo.XML = m_gmaestraGuardataBAL.GetGenericXML(gMaestraInfo.uuid)
                                        End If
                                        ' If both lookups return Nothing, Trim throws. The inner
                                        ' Catch reports that invoice as having no XML.
                                        Dim Source As String = gMaestraInfo.XML.Trim
                                        ' Removes whitespace between tags, so "<a>\n  <b>" becomes
                                        ' "<a><b>". Text content inside elements is left as it is.
                                        Source = Regex.Replace(Source, ">\s+<", "><", RegexOptions.None)

                                        Dim destFileName As String = IO.Path.Combine(destPath, String.Format("{0}.xml", m_gMaestraBAL.GetMaestraOutputFileName(gMaestraInfo, OutputNameFormat)))

                                        ' StreamWriter opened with only a path replaces any
                                        ' existing file of the same name.
                                        Using destFileSW As New IO.StreamWriter(destFileName)
                                            destFileSW.Write(Source)
                                        End Using
                                        ' Writes one log entry per saved file, named as
                                        ' Serie-Folio.xml.
                                        Satelites.AuditaNET.Core.BusinessLayer.CLS_Bitacora_BAL.pushBitacoraSAT("Descargas de XML", String.Format("{0}-{1}.xml", gMaestraInfo.Serie, gMaestraInfo.Folio), "", 0, "Descarga OK", gMaestraInfo.Origen, "")
                                    Catch ex As Exception
                                        ' Overwritten for each failing row, so earlier error
                                        ' messages are lost. The rows that succeeded are still on
                                        ' disk.
                                        errorOutput = String.Format("La factura con UUID [{0}] no contiene XML. Algunas veces el SAT no devuelve el XML de las facturas. Favor de revisar en el portal de contribuyente del SAT. {1}", gMaestraInfo.uuid, ex.Message)
                                    End Try
                                End If
                            Next
                            ' Raising the error here sends it to the outer Catch, which shows only
                            ' the message text.
                            If Not String.IsNullOrEmpty(errorOutput) Then
                                Throw New Exception(errorOutput)
                            Else
                                MessageBox.Show("Archivos descargados correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            Finally
                bEnableEvents = True
                Cursor = Cursors.Default
            End Try
        End If
    End Sub
    Private Sub DownloadPDFBarButtonItem_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs)
        If bEnableEvents = True Then
            bEnableEvents = False
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Try
                Dim errorOutput As String = ""
                If Not TempGridCheckMarkSelection Is Nothing Then
                    If TempGridCheckMarkSelection.SelectedCount > 0 Then
                        Dim destPath As String = ""
                        Dim oSave As New SaveFileDialog
                        oSave.FileName = "Save Here"
                        If oSave.ShowDialog = DialogResult.OK Then
                            destPath = IO.Path.GetDirectoryName(oSave.FileName)
                        End If
                        If Not String.IsNullOrEmpty(destPath) Then
                            ' Shown only when not already visible, so an existing wait form is
                            ' reused rather than opened twice.
                            If Not splashScreenManager1.IsSplashFormVisible Then
                                splashScreenManager1.ShowWaitForm()
                                splashScreenManager1.SetWaitFormCaption("Exportando PDF")
                                splashScreenManager1.SetWaitFormDescription("...")
                            End If
                            Dim gMaestraSAT As New Satelites.AuditaNET.Core.BusinessLayer.CLS_gMaestraSAT_BAL

                            Dim reportBAL As New CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL
                            Dim reportInfo As CoreFoundation.eBook.EntityObjects.CLS_ReportInfo = reportBAL.GetReport(ReportNameComprobante)
                            Dim reportRecibosInfo As CoreFoundation.eBook.EntityObjects.CLS_ReportInfo = reportBAL.GetReport(ReportNameRecibo)
                            ' Both report definitions are found by report Id under the RPT folder
                            ' beside the executable.
                            Dim reportPathRecibos As String = reportBAL.GetRPTFilePath(IO.Path.Combine(Application.StartupPath, "RPT"), reportRecibosInfo.Id)
                            Dim reportPath As String = reportBAL.GetRPTFilePath(IO.Path.Combine(Application.StartupPath, "RPT"), reportInfo.Id)
                            Dim cryRecibosRpt As Crystal.ReportDocument = CLS_Report.LoadRPT(reportPathRecibos, Nothing)
                            Dim cryRpt As Crystal.ReportDocument = CLS_Report.LoadRPT(reportPath, Nothing)
                            ' The Finally block closes and disposes both report documents whether
                            ' or not any row fails.
                            Try


                            For index = 0 To TempGridCheckMarkSelection.SelectedCount - 1
                                ' Progress text counts from one. Example: the third of ten rows
                                ' shows "3 de 10".
                                splashScreenManager1.SetWaitFormDescription(String.Format("{0} de {1}", index + 1, TempGridCheckMarkSelection.SelectedCount))
                                Dim gMaestraInfo As Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo = GetMaestraFromGrid(TempGridCheckMarkSelection.GetSelectedRow(index))

                                Dim fileNamePDF As String = String.Format("{0}.PDF", m_gMaestraBAL.GetMaestraOutputFileName(gMaestraInfo, OutputNameFormat))
                                Dim fileNameOutput As String = IO.Path.Combine(destPath, fileNamePDF)

                                Dim qRbal As New Satelites.Guardata.Core.BusinessLayer.CLS_QRCodeBAL()
                                ' Same temporary QR key as in printing; it is deleted at the end
                                ' of each loop pass.
                                Dim id As Integer = 99
                                Dim entity As Satelites.Guardata.Core.EntityObjects.CLS_gComprobanteInfo =
                                    New Satelites.AuditaNET.Core.BusinessLayer.CLS_gComproanteSAT_BAL().GetEntityObject(gMaestraInfo.ID)
                                If Not entity Is Nothing Then
                                    With qRbal
                                        .BuildAndInsertQRCode(id, gMaestraInfo.ID, gMaestraInfo.Total, gMaestraInfo.TipoDeCambio, gMaestraInfo.VersionCFDI, entity.SelloCFD, gMaestraInfo.RFCEmisor, gMaestraInfo.RFCReceptor,
                                                              gMaestraInfo.uuid, 2)
                                    End With
                                End If
                                ' A stored PDF takes priority over rendering. If the attachment
                                ' cannot be loaded, or its Id is not above 0, nothing is written
                                ' for that row and no error is recorded.
                                If gMaestraInfo.IdPDF > 0 Then
                                    Dim FileAttachInfo As New CoreFoundation.eBook.EntityObjects.CLS_FileAttachInfo()
                                    FileAttachInfo = (New CoreFoundation.eBook.BusinessLayer.CLS_FileAttach()).GetFileAttach(gMaestraInfo.IdPDF, True)
                                    If Not FileAttachInfo Is Nothing AndAlso FileAttachInfo.Id > 0 Then
                                        PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(fileNameOutput, FileAttachInfo.FileData)
                                        Satelites.Guardata.Core.BusinessLayer.CLS_BitacoraBAL.PushBitacora("Descargas de PDF", String.Format("{0}{1}.xml", gMaestraInfo.Serie, gMaestraInfo.Folio), "", 0, "Descarga OK", gMaestraInfo.TipoComprobante, "")
                                    End If
                                Else
                                    Dim cryRptCrystal As Crystal.ReportDocument = Nothing
                                    ' Exact, case-sensitive match on the trimmed Origen. Only
                                    ' payroll receipts use the receipt report; every other origin
                                    ' uses the voucher report.
                                    If gMaestraInfo.Origen.Trim = "Recibos de Nómina".Trim Then
                                        cryRptCrystal = cryRecibosRpt
                                    Else
                                        cryRptCrystal = cryRpt
                                    End If
                                    ' One invoice ID per export, so each PDF holds exactly one
                                    ' voucher from the shared report document.
                                    cryRptCrystal.SetParameterValue("@gMaestraIds", gMaestraInfo.ID.ToString)
                                    cryRptCrystal.ExportToDisk(CrystalDecisions.Shared.ExportFormatType.PortableDocFormat, fileNameOutput)
                                End If
                                ' Removes the QR record for this row before the next row reuses
                                ' key 99.
                                qRbal.DeleteQRCode(id, gMaestraInfo.ID)
                            Next
                            Finally
                            cryRecibosRpt.Close()
                            cryRecibosRpt.Dispose()
                            cryRecibosRpt = Nothing
                            cryRpt.Close()
                            cryRpt.Dispose()
                            cryRpt = Nothing
                            End Try
                            ' Closes the wait form before the result message box, so the two do
                            ' not overlap.
                            If splashScreenManager1.IsSplashFormVisible Then
                                splashScreenManager1.CloseWaitForm()
                            End If

                            If Not String.IsNullOrEmpty(errorOutput) Then
                                Throw New Exception(errorOutput)
                            Else
                                MessageBox.Show("Archivos descargados correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End If
                        End If
                    End If

                End If
            Catch ex As Exception
                ' The message and stack trace are shown together, joined by a line feed.
                MessageBox.Show(ex.Message + vbLf + ex.StackTrace, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Finally
                bEnableEvents = True
                Cursor = Cursors.Default
                ' The wait form is closed here again in case an exception skipped the earlier
                ' close.
                If splashScreenManager1.IsSplashFormVisible Then
                    splashScreenManager1.CloseWaitForm()
                End If
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Each click flips the auto-filter row between shown and hidden.
    ''' </summary>
    Private Sub FilterBarButtonItem_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs)
        ImportGrid1View.OptionsView.ShowAutoFilterRow = Not ImportGrid1View.OptionsView.ShowAutoFilterRow
    End Sub
    ''' <summary>
    ''' Each click toggles the find panel between shown and hidden.
    ''' </summary>
    Private Sub SearchBarButtonItem_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs)
        If ImportGrid1View.IsFindPanelVisible Then
            ImportGrid1View.HideFindPanel()
        Else
            ImportGrid1View.ShowFindPanel()
        End If
    End Sub
    ''' <summary>
    ''' Exports the grid control to an Excel file and opens it. The guard blocks a second export
    ''' while one is running.
    ''' </summary>
    Private Sub ExportExcelBarButtonItem_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs)
        If bEnableEvents = True Then
            bEnableEvents = False
            Try
                LORVAVEX.MINETRA.WinForms.Common.Classes.CLS_Excel.ExportAndOpenExcelFile(ImportGrid2Control1)
            Catch ex As Exception
                MessageBox.Show(String.Format("ExportExcelbarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Finally
                bEnableEvents = True
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Colors data rows only; group and special rows have negative handles. A row is colored only
    ''' when its Cancelado value is true. The finished statuses listed, or the IsCancelled flag,
    ''' give salmon; "En proceso" gives orange-yellow. The status strings are matched exactly with
    ''' Equals.
    ''' </summary>
    Private Sub ImportGrid1View_RowStyle(ByVal sender As System.Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs)
        If e.RowHandle >= 0 Then
            If Convert.ToBoolean(ImportGrid1View.GetRowCellValue(e.RowHandle, ImportGrid1View.Columns("Cancelado"))) Then
                'campo cancelado
                If Equals("Cancelado sin aceptación", ImportGrid1View.GetRowCellValue(e.RowHandle, EstatusCancelaciongridColumn)) OrElse
                    Equals("Cancelado con aceptación", ImportGrid1View.GetRowCellValue(e.RowHandle, EstatusCancelaciongridColumn)) OrElse
                    Equals("Cancelado", ImportGrid1View.GetRowCellValue(e.RowHandle, EstatusCancelaciongridColumn)) OrElse
                    Equals("Aceptación cancelación", ImportGrid1View.GetRowCellValue(e.RowHandle, EstatusCancelaciongridColumn)) OrElse
                    Equals("Plazo vencido", ImportGrid1View.GetRowCellValue(e.RowHandle, EstatusCancelaciongridColumn)) OrElse
                    Convert.ToBoolean(ImportGrid1View.GetRowCellValue(e.RowHandle, IsCancelledGridColumn)) Then
                    e.Appearance.BackColor = Color.Salmon
                    e.Appearance.BackColor2 = Color.SeaShell
                End If
                ' Checked after the salmon rule, so "En proceso" wins when IsCancelled is also
                ' true.
                If Equals("En proceso", ImportGrid1View.GetRowCellValue(e.RowHandle, EstatusCancelaciongridColumn)) Then
                    e.Appearance.BackColor = Color.FromArgb(255, 200, 100)
                    e.Appearance.BackColor2 = Color.LightYellow
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the sender view rather than a named view, coloring a payment row salmon when its
    ''' cancelled column is true.
    ''' </summary>
    Private Sub PagosGridView_RowStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs)
        Dim gv As DevExpress.XtraGrid.Views.Grid.GridView = CType(sender, DevExpress.XtraGrid.Views.Grid.GridView)
        If e.RowHandle >= 0 Then
            If Convert.ToBoolean(gv.GetRowCellValue(e.RowHandle, CanceladoPagoGridColumn)) Then
                e.Appearance.BackColor = Color.Salmon
                e.Appearance.BackColor2 = Color.SeaShell
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same salmon coloring for credit-note rows, driven by their own cancelled column.
    ''' </summary>
    Private Sub NotasDeCreditoGridView_RowStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs)
        Dim gv As DevExpress.XtraGrid.Views.Grid.GridView = CType(sender, DevExpress.XtraGrid.Views.Grid.GridView)
        If e.RowHandle >= 0 Then
            If Convert.ToBoolean(gv.GetRowCellValue(e.RowHandle, CanceladoNCGridColumn)) Then
                e.Appearance.BackColor = Color.Salmon
                e.Appearance.BackColor2 = Color.SeaShell
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns True only when exactly one row is checked, that row is not yet cancelled, and the
    ''' fiscal-year rule allows it. An already cancelled row opens InternalCancellationForm in query
    ''' mode with its uuid and returns False. Every rejection shows its own message.
    ''' </summary>
    Private Function ValidateSelection() As Boolean
        If (TempGridCheckMarkSelection.SelectedCount <> 1) Then
            MessageBox.Show("Debe seleccionar un comprobante para Cancelar.", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False

        ElseIf (Convert.ToBoolean((TryCast(TempGridCheckMarkSelection.GetSelectedRow(0), DataRowView)("Cancelado"))) = True) Then
            If (MessageBox.Show("El comprobante seleccionado ya está cancelada, se mostrará su información de cancelación.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information) = Windows.Forms.DialogResult.OK) Then
                gMaestraSATBAL = New Satelites.AuditaNET.Core.BusinessLayer.CLS_gMaestraSAT_BAL

                Dim dialog = New InternalCancellationForm
                dialog.UUIDToCancel = TryCast(TempGridCheckMarkSelection.GetSelectedRow(0), DataRowView)("uuid").ToString
                dialog.esConsulta = True
                dialog.ShowDialog()
            End If
            Return False
        End If

        ' validar que el usuario puede cancelar el comprobante seleccionado.
        ' arriba en la grid debe seleccionar el ejercicio, y este ejercicio NO debe ser el actual, eso marca el aviso.
        Dim DiferenciaEjercicio As Integer
        ' Current year minus the chosen year. Example: a spin value two years back gives 2, which
        ' is rejected. A non-numeric Text makes Convert.ToInt32 throw.
        DiferenciaEjercicio = DateTime.Now.Year - Convert.ToInt32(AnioSpinEdit.Text)

        If (DiferenciaEjercicio > 1) Then
            MessageBox.Show("Ústed está seleccionando un comprobante de ejercicios anteriores, ya no se permiten cancelar.", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Information)
            'retornamos false para que detenga el flujo del proceso
            Return False
        Else
            ' The last allowed day for cancelling previous-year invoices is March 31 of the
            ' current year.
            Dim FechaLimite As New Date(DateTime.Now.Year, 3, 31)
            If (DiferenciaEjercicio = 1) Then
                ' The limit date itself still counts as allowed, because of the equality test.
                If (DateTime.Now.Date < FechaLimite OrElse DateTime.Now.Date = FechaLimite) Then
                    ' debajo del límite
                    ' mostrar un mensaje diciendo que si está seguro de continuar
                    If (MessageBox.Show("Ústed está seleccionando un comprobante del ejercicio anterior, sólo se permitirán cancelar hasta el 31 de Marzo del año en curso. ¿Desea continuar?", "Aviso", MessageBoxButtons.OKCancel, MessageBoxIcon.Information) = DialogResult.OK) Then

                        ' Checked again after the prompt closes, so this only triggers if the date
                        ' moves past the limit while the prompt is open.
                        If (DateTime.Now.Date > FechaLimite) Then
                            ' Si selecciona del ejercicio anterior
                            ' YA ES 1ro. DE ABRIL ó DESPUES
                            MessageBox.Show("No se puede continuar con la cancelación porque esta fuera de la fecha límite establecida por el SAT", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Information)

                            'retornamos false para que detenga el flujo del proceso
                            Return False
                        End If
                    Else
                        'retornamos false para que detenga el flujo del proceso
                        Return False
                    End If
                Else
                    MessageBox.Show("No se puede continuar con la cancelación porque esta fuera de la fecha límite establecida por el SAT", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return False
                End If
            End If

            ' Reached for a difference of 0, a negative difference (spin year ahead of today), or
            ' 1 on or before the limit after the user confirms.
            Return True
        End If
    End Function

End Class
End Namespace
