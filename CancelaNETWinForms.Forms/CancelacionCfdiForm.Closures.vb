' Builds the cancellation grid's data and holds small state objects whose methods are handed to
' delegates. LoadPendientesClosure.LoadPendingCancelations walks every configured project, queries
' header rows and their details, reports progress through Owner.Callback, and normalizes status
' text. It then marshals LoadResultContext.BindGrid onto the grid's thread. Owner must be assigned
' before the load runs. The form's multiselection handler gathers qualifying rows, opens
' CancellationResponseForm and then reloads the grid through LoadPendientes.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.PROCNASA.BackgroundTask

Partial Public Class CancelacionCfdiForm
    Inherits eBookGeneralRibbonForm

#Region "[M]  MÉTODOS"

#Region "{D}  Carga de Información"

#Region "Facturas"

    Partial Friend NotInheritable Class LoadPendientesClosure

        Public IncludePending As Boolean
        Public Owner As CancelacionCfdiForm

        ''' <summary>
        ''' Only IncludePending is copied, so Owner stays Nothing and must be set before
        ''' LoadPendingCancelations is called.
        ''' </summary>
        Public Sub New(ByVal other As LoadPendientesClosure)
            If other IsNot Nothing Then
                Me.IncludePending = other.IncludePending
            End If
        End Sub

        Friend Sub LoadPendingCancelations()

            Try

                ' Context points back to this closure so BindGrid can reach Owner when it runs on
                ' the UI thread.
                Dim loadContext As New LoadResultContext(Nothing)
                loadContext.Context = Me
                loadContext.Result = New DataSet
                Dim dtHeader As New DataTable
                Dim dtDetails As New DataTable

                For Each item In Me.Owner.CancelacionConfigInfo.ProjectsConfig

                    ' The connection is switched before a new BAL is built, so the queries in this
                    ' iteration run against the current project.
                    Me.Owner.ChangeConfig99Connection(item.ProjectId)

                    Dim bal As New CLS_FacturasCancelacion_BAL
                    Dim dtTemp As DataTable = Nothing

                    ' With nothing loaded yet, all received cancellations are fetched, with
                    ' IncludePending passed along. Otherwise only the UUIDs loaded earlier for
                    ' this project's RFC are re-queried. A project whose RFC has no entry leaves
                    ' dtTemp as Nothing and is skipped.
                    If Me.Owner.LoadedUuids Is Nothing OrElse Me.Owner.LoadedUuids.Count <= 0 Then
                        dtTemp = bal.GetCancelacionesPendientes(CLS_FacturasCancelacion_Info.eTipoCancelacion.Recibidas, Me.IncludePending)
                    Else
                        If Me.Owner.LoadedUuids.ContainsKey(item.RFC) AndAlso Me.Owner.LoadedUuids(item.RFC) IsNot Nothing AndAlso Me.Owner.LoadedUuids(item.RFC).Count > 0 Then
                            dtTemp = bal.GetCancelaciones(Me.Owner.LoadedUuids(item.RFC))
                        End If
                    End If

                    If Not dtTemp Is Nothing Then

                        ' These display columns are added when the query lacks them, so the row
                        ' writes below and the later Merge find them.
                        If Not dtTemp.Columns.Contains("ESTATUS") Then
                            dtTemp.Columns.Add("ESTATUS", GetType(String))
                        End If

                        If Not dtTemp.Columns.Contains("MENSAJE") Then
                            dtTemp.Columns.Add("MENSAJE", GetType(String))
                        End If

                        If Not dtTemp.Columns.Contains("CFDIENPRODUCCION") Then
                            dtTemp.Columns.Add("CFDIENPRODUCCION", GetType(Boolean))
                        End If

                        If Not dtTemp.Columns.Contains("TIEMPORESTANTE") Then
                            dtTemp.Columns.Add("TIEMPORESTANTE", GetType(String))
                        End If

                        ' Despite its name, this list collects distinct non-null NUM_DOC values.
                        ' They become the key set for GetCancelacionesDetails.
                        Dim uuids As New List(Of Integer)

                        Dim indice As Integer = dtTemp.Columns.Item("UUID").Ordinal

                        indice.ToString()

                        ' Test and duplicate rows are removed before the loop, so the progress
                        ' count covers only the rows that remain.
                        Me.Owner.DeleteTestUuids(dtTemp)
                        Me.Owner.DeleteDuplicateInfo(dtTemp)

                        Dim dtConfig As CLS_GeneralConfigInfo = (New CLS_GeneralConfigBAL()).LoadGeneralConfiguracion()

                        If Not dtConfig.CFDIEnProduccion Then
                            ' The SHOWCOLUMN event is raised only when the configuration says
                            ' CFDIs are not in production.
                            Me.Owner.Callback.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "SHOWCOLUMN"})
                        End If

                        Dim counter As Integer = 0

                        For Each dr As DataRow In dtTemp.Rows

                            ' The percentage is 100*(counter+1)/rowCount. For example, the third
                            ' of 8 rows gives 37.5 before it is converted to IntValue's type.
                            ' Math.Max keeps the divisor at least 1.
                            Me.Owner.Callback.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "PROGRESS", .MssgGral = "Espere un momento", .MssgDet = String.Format("Procesando {0} de {1}", counter + 1, dtTemp.Rows.Count), .IntValue = 100 * (counter + 1) / Math.Max(1, dtTemp.Rows.Count)})

                            If Not IsDBNull(dr.Item("NUM_DOC".ToUpper())) Then
                                If uuids.Contains(dr.Item("NUM_DOC".ToUpper())) = False Then
                                    uuids.Add(dr.Item("NUM_DOC".ToUpper()))
                                End If
                            End If

                            ' The numeric EstatusCancelacion is cast to the enum and turned into
                            ' text. A null status makes CInt throw, which ends the whole load in
                            ' the Catch.
                            Dim MENSAJE As String = CLS_CancelacionCFDI.GetEstatusCancelacion(CType(CInt(dr.Item("EstatusCancelacion".ToUpper())), CLS_ComprobanteInfo.eEstatusCancelacion))

                            dr.Item("ESTATUS") = MENSAJE
                            dr.Item("CFDIENPRODUCCION") = dtConfig.CFDIEnProduccion

                            counter += 1

                        Next

                        ' Merge accumulates rows across projects, and the first merge brings the
                        ' schema into the empty dtHeader.
                        dtHeader.Merge(dtTemp)

                        ' Details are fetched while the connection still points at this project,
                        ' using only this project's NUM_DOC list.
                        Dim dtTempDetails As DataTable = bal.GetCancelacionesDetails(uuids)

                        If Not dtTempDetails Is Nothing Then
                            dtDetails.Merge(dtTempDetails)
                        End If

                    End If

                Next

                dtHeader.TableName = "Header"
                dtDetails.TableName = "Details"

                loadContext.Result.Tables.Add(dtHeader)
                loadContext.Result.Tables.Add(dtDetails)

                ' Statuses containing "SIN" or "CON" are kept as they are. Other statuses are
                ' mapped to short labels, with RECHA tested before ACEPTA. For example, "Solicitud
                ' rechazada" becomes "Rechazado". Text matching none of the keywords is left
                ' unchanged.
                For Each item As DataRow In loadContext.Result.Tables("Header").Rows

                    Dim ESTATUS As String = item("ESTATUS").ToString()

                    If ESTATUS.ToUpper.Contains("SIN") OrElse ESTATUS.ToUpper.Contains("CON") Then
                    Else
                        If ESTATUS.ToUpper.Contains("RECHA") Then
                            item("ESTATUS") = "Rechazado"
                        ElseIf ESTATUS.ToUpper.Contains("ACEPTA") Then
                            item("ESTATUS") = "Aceptado"
                        ElseIf ESTATUS.ToUpper.Contains("PROCESO") Then
                            item("ESTATUS") = "En proceso"
                        End If
                    End If

                Next

                ' Recording the loaded rows means the next refresh takes the per-RFC re-query
                ' branch instead of the full pending query.
                Me.Owner.SetLoadedUuids(loadContext.Result.Tables("Header"))

                ' Invoke runs BindGrid synchronously on the thread that owns the grid control.
                Me.Owner.FacturasGridControl.Invoke(New Action(AddressOf loadContext.BindGrid))

            Catch ex As Exception
                ' Errors are reported by message only and not rethrown. The grid keeps its
                ' previous data source.
                Me.Owner.ShowMessageBox($"LoadPendientes: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try

        End Sub

    End Class

    Friend NotInheritable Class LoadResultContext

        Public Result As DataSet
        Public Context As LoadPendientesClosure

        ''' <summary>
        ''' Only Result is copied. Context must be assigned before BindGrid runs.
        ''' </summary>
        Public Sub New(ByVal other As LoadResultContext)
            If other IsNot Nothing Then
                Me.Result = other.Result
            End If
        End Sub

        Friend Sub BindGrid()
            ' The data source is set before CreateNewColumns receives the same Header table.
            Me.Context.Owner.FacturasGridControl.DataSource = Me.Result.Tables("Header")
            Me.Context.Owner.CreateNewColumns(Me.Result.Tables("Header"))
        End Sub

    End Class

    Friend NotInheritable Class ConfigRfcFilter

        Public Rfc As String

        ''' <summary>
        ''' Predicate matching a project configuration whose RFC equals Rfc exactly.
        ''' </summary>
        Friend Function MatchesRfc(ByVal config As CancelacionConfigProjectsConfig) As Boolean
            Return config.RFC = Me.Rfc
        End Function

    End Class

    Friend NotInheritable Class ProjectIdFilter

        Public Rfc As String

        ''' <summary>
        ''' Identical test to ConfigRfcFilter.MatchesRfc.
        ''' </summary>
        Friend Function MatchesRfc(ByVal config As CancelacionConfigProjectsConfig) As Boolean
            Return config.RFC = Me.Rfc
        End Function

    End Class

#End Region

#End Region

    Friend NotInheritable Class LastConsultDateState

        Public LastConsultTime As Date
        Public Owner As CancelacionCfdiForm

        Friend Sub UpdateLabel()

            ' The time is shown in 12-hour form with an AM/PM designator.
            Me.Owner.LabelControlConsulta.Text = $"Última Consulta: {Me.LastConsultTime.ToString("dd/MM/yyyy hh:mm:ss tt")}"

            ' The label turns red when the owner reports that too long has passed since the last
            ' consult, and black otherwise.
            Me.Owner.LabelControlConsulta.Appearance.ForeColor = If(Me.Owner.LongTimeSinceLastConsult(), Color.Red, Color.Black)

        End Sub

    End Class

    Friend NotInheritable Class RedistInstallPrompt

        Public Message As String
        Public Downloader As CLS_Downloader_BAL

        Friend Sub PromptInstall()
            ' Any answer other than Yes leaves the redistributable uninstalled.
            If MessageBox.Show(Me.Message & Environment.NewLine & "¿Instalar ahora?", "Información", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
                Me.Downloader.InstallRedist()
            End If
        End Sub

    End Class

    Friend NotInheritable Class MessageBoxArgs

        Public Text As String
        Public Caption As String
        Public Buttons As MessageBoxButtons
        Public Icon As MessageBoxIcon

        Friend Sub Show2()
            ' The dialog result is discarded.
            MessageBox.Show(Me.Text, Me.Caption, Me.Buttons, Me.Icon)
        End Sub

    End Class

    Friend NotInheritable Class ChangeConfigRequest

        Public Rfc As String
        Public Owner As CancelacionCfdiForm

        ''' <summary>
        ''' Returns False after showing the exception message when the switch fails, so callers can
        ''' stop without handling the exception.
        ''' </summary>
        Friend Function TrySwitchConnection() As Boolean
            Try
                Me.Owner.ChangeConfig99ConnectionByRFC(Me.Rfc)
                Return True
            Catch ex As Exception
                Me.Owner.ShowMessageBox(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End Try
        End Function

    End Class

    ''' <summary>
    ''' Returns True whenever multiple-selection mode is on, including when the selection is refused
    ''' or nothing qualifies, so the caller knows the request was handled. Returns False otherwise.
    ''' </summary>
    Private Async Function VerifyAndGetMultiselectionInvoices(ByVal SelectedRows As List(Of Integer), ByVal AceptarSolicitud As Boolean) As Task(Of Boolean)

        Try

            If Me.CancelacionConfigInfo.GeneralConfig.MultipleSelectionMode Then

                Dim providers As New List(Of String)

                ' Collects the distinct non-empty emitter RFCs among the selected rows. The list
                ' is used for the single-supplier rule and is passed to the response dialog.
                For Each rowHandle As Integer In SelectedRows

                    Dim rfcEmisor As String = Me.FacturasGridView.GetRowCellDisplayText(rowHandle, "RFCEmisor".ToUpper())

                    If Not String.IsNullOrEmpty(rfcEmisor) Then
                        If providers.Count = 0 Then
                            providers.Add(rfcEmisor)
                        ElseIf Not providers.Contains(rfcEmisor) Then
                            providers.Add(rfcEmisor)
                        End If
                    End If

                Next

                ' With single-supplier selection enabled, rows from two or more emitters are
                ' refused with a message and nothing is cancelled.
                If Me.CancelacionConfigInfo.GeneralConfig.UniqueSupplierSelection And providers.Count > 1 Then
                    MessageBox.Show("Seleccione comprobantes correspondientes a un solo proveedor.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return True
                End If

                Dim dtUuids As New DataTable
                dtUuids.Columns.Add("Id", GetType(Integer))
                dtUuids.Columns.Add("UUID", GetType(String))
                dtUuids.Columns.Add("RFC", GetType(String))

                For Each rowHandle As Integer In SelectedRows

                    ' Only rows whose status display text converts to 6 are queued. Non-numeric
                    ' text makes CDbl throw, and the Catch rewraps that error.
                    If CDbl(Me.FacturasGridView.GetRowCellDisplayText(rowHandle, "EstatusCancelacion".ToUpper())) = 6 Then

                        Dim numDoc As Integer = Convert.ToInt32(Me.FacturasGridView.GetRowCellDisplayText(rowHandle, "NUM_DOC"))
                        Dim uuid As String = Convert.ToString(Me.FacturasGridView.GetRowCellDisplayText(rowHandle, "UUID"))
                        ' The receptor RFC is upper-cased and trimmed before it goes into the
                        ' table handed to the dialog.
                        Dim rfcReceptor As String = Convert.ToString(Me.FacturasGridView.GetRowCellDisplayText(rowHandle, "RFCReceptor".ToUpper())).ToUpper().Trim()

                        dtUuids.Rows.Add(numDoc, uuid, rfcReceptor)

                    End If

                Next

                ' The dialog opens and the grid reloads only when at least one row qualified.
                If dtUuids IsNot Nothing AndAlso dtUuids.Rows.Count > 0 Then

                    Using responseForm As New CancellationResponseForm() With {.CancelacionConfigInfo = Me.CancelacionConfigInfo, .UUIDs = dtUuids, .AceptarSolicitudes = AceptarSolicitud, .ProvidersList = providers, .UniqueSupplier = Me.CancelacionConfigInfo.GeneralConfig.UniqueSupplierSelection}
                        responseForm.ShowDialog()
                    End Using

                    Me.ImageSplash.Show("Espere un momento", "Actualizando tabla...")

                    ' Reloading after the modal dialog closes picks up status changes made in the
                    ' dialog.
                    Await Me.LoadPendientes()

                End If

                Return True

            End If

            Return False

        Catch ex As Exception
            ' Only the original message is carried into the new exception, prefixed with the
            ' method name.
            Throw New Exception($"VerifyAndGetMultiselectionInvoices: {ex.Message}")
        End Try

    End Function

#End Region

End Class
