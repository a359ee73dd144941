' Lists invoices with pending cancellation requests, loads an Excel file of comprobantes, and
' accepts or rejects the cancellation of selected grid rows. On load, LoadPendientes builds a
' header table linked to its details and binds it to the invoice grid. Both the Accept and Reject
' buttons go through ResponderCancelacion, which collects the selected rows, asks for confirmation
' and starts RespuestaMultiple on a new thread through Callback. The worker reports back only
' through Callback.FireEvent with a StepCustom tag, and callback_GralCallBack turns each tag into
' splash, row or message-box updates. The shared bEnableEvents flag blocks new actions from the
' start of an operation until HIDELOADING arrives.
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.Controls
Imports System.Threading

Namespace Forms
Public Class xCNP130010

    ''' <summary>
    ''' First table of the loaded Excel file; it stays Nothing until a load succeeds, and
    ''' ResponderCancelacion refuses to run while it is Nothing.
    ''' </summary>
    Private dtCfdData As DataTable
    ''' <summary>
    ''' Header table bound to the invoice grid; its DataRows are what the worker later updates
    ''' through UPDATEROW and SETROWMESSAGE.
    ''' </summary>
    Private dtFacturasPendientes As DataTable
    ''' <summary>
    ''' Bridge between the worker thread and the form: RunMethod starts the thread and FireEvent
    ''' raises GralCallBack with a progress or result step.
    ''' </summary>
    Private Callback As CLS_BackgroundCallBack
    Private LoadingSplash As CTRL_LoadingSplash

    Private Sub xCNP130010_Load(sender As Object, e As EventArgs) Handles Me.Load

        Try

            FormNameBarStaticItem.Caption = Name

            ' The progress splash is created once here and reused by every SHOWLOADING, PROGRESS
            ' and HIDELOADING step.
            LoadingSplash = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.ProgressBar, HorzAlignment.Center)
            Callback = New CLS_BackgroundCallBack
            ' The handler must be attached before any RunMethod call, or the worker's steps,
            ' including the one that restores bEnableEvents, would go unhandled.
            AddHandler Callback.GralCallBack, AddressOf callback_GralCallBack

            ' LoadPendientes returns Nothing when the header query gives no table, which leaves
            ' the grid empty; its wrapped exceptions are shown here with the Load prefix.
            dtFacturasPendientes = LoadPendientes()
            FacturasGridControl.DataSource = dtFacturasPendientes
        Catch ex As Exception
            MessageBox.Show(String.Format("xCNP130010_Load : {0}", ex.Message))
        End Try
    End Sub

    Private Sub CargarExcelBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles CargarExcelBarButtonItem.ItemClick

        ' Clicks are ignored while another operation holds the flag, and the Finally block
        ' restores it even when the dialog is cancelled or loading fails.
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor

            Try
                Dim Dialog As New OpenFileDialog() With {.Filter = "Excel | *.xls;*.xlsx"}

                If (Dialog.ShowDialog() = DialogResult.OK) Then

                    ' The wait form lives only inside the Using block, so it is disposed together
                    ' with the manager.
                    Using Spliscreen As New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), False, False)

                        Spliscreen.ShowWaitForm()
                        Spliscreen.SetWaitFormCaption("Espere un momento")
                        Spliscreen.SetWaitFormDescription("Cargando archivo de Excel...")

                        Dim dsData As DataSet = CLS_Excel.GetExcelDataSet(Dialog.FileName)

                        ' If the reader returns no dataset or no tables, nothing is rebound and
                        ' any previously loaded dtCfdData stays in use.
                        If ((Not IsNothing(dsData)) AndAlso (dsData.Tables.Count > 0)) Then
                            dtCfdData = dsData.Tables(0)
                            ' Adds a Mensaje column as Boolean, but only when the sheet does not
                            ' already have one.
                            If (Not dtCfdData.Columns.Contains("Mensaje")) Then
                                dtCfdData.Columns.Add("Mensaje", GetType(Boolean))
                            End If
                            DataGridControl.DataSource = dtCfdData

                            ' The wait form is closed before CheckFields so that its message boxes
                            ' are not hidden behind it.
                            If Spliscreen.IsSplashFormVisible Then Spliscreen.CloseWaitForm()

                            ' Warns when the sheet lacks a UUID column, which RespuestaMultiple
                            ' needs to match grid rows against the file.
                            CheckFields()
                        End If

                    End Using

                End If

            Catch ex As Exception
                MessageBox.Show(String.Format("CargarExcelBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If

    End Sub

    Private Sub AceptarBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles AceptarBarButtonItem.ItemClick
        ' Accept and Reject share one path, and the flag selects which service call or test
        ' message is used for each row.
        ResponderCancelacion(True)
    End Sub

    Private Sub RechazarBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles RechazarBarButtonItem.ItemClick
        ResponderCancelacion(False)
    End Sub

    Private Sub callback_GralCallBack(sender As Object, e As CLS_BackgroundResponse)
        Try

            ' Tags arrive from RespuestaMultiple in this order: SHOWLOADING, then one PROGRESS
            ' plus either UPDATEROW or SETROWMESSAGE per row, then a final PROGRESS, FINISHED or
            ' ERROR, and always HIDELOADING last.
            Select Case e.Response.StepCustom
                Case "ERROR"
                    '##################################################
                    ' Mensaje de error 
                    MessageBox.Show(e.Response.StrValue, "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Case "CANCEL"
                    '##################################################
                    MessageBox.Show("Proceso cancelado por el usuario.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Case "SHOWLOADING"
                    '##################################################
                    ' Estado inicial de la barra de progreso
                    bEnableEvents = False
                    LoadingSplash.SetProgressValue(0)
                    LoadingSplash.Show("Espere un momento", "procesando...")
                Case "HIDELOADING"
                    '##################################################
                    ' Se oculta la barra de progreso 
                    LoadingSplash.Hide()
                    ' Releases the lock that ResponderCancelacion kept set when it started the
                    ' worker.
                    bEnableEvents = True
                Case "PROGRESS"
                    '##################################################
                    ' Se actualiza el progreso de la barra de progreso 
                    LoadingSplash.SetCaption(e.Response.MssgGral)
                    LoadingSplash.SetDescription(e.Response.MssgDet)
                    LoadingSplash.SetProgressValue(e.Response.IntValue)
                Case "SETROWMESSAGE"
                    '##################################################
                    Dim dr As DataRow = TryCast(e.Response.Obj, DataRow)
                    If (dr IsNot Nothing) Then
                        dr("Mensaje") = e.Response.StrValue
                    End If
                Case "UPDATEROW"
                    '##################################################
                    Dim dr As DataRow = TryCast(e.Response.Obj, DataRow)
                    If (dr IsNot Nothing) Then
                        ' Stores the numeric status, the message and the status text, using the
                        ' same GetEstatusCancelacion mapping that LoadPendientes uses.
                        dr("EstatusCancelacion") = e.Response.IntValue
                        dr("Mensaje") = e.Response.StrValue
                        dr("Estatus") = CLS_CancelacionCFDI.GetEstatusCancelacion(CType(e.Response.IntValue, CLS_ComprobanteInfo.eEstatusCancelacion))
                    End If

                Case "FINISHED"
                    '##################################################
                    ' Indica que el proceso se ha terminado
                    MessageBox.Show(e.Response.StrValue, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Select
        Catch ex As Exception
            MessageBox.Show(String.Format("callback_GralCallBack: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Queries pending cancellations, adds the display columns and fills them, fetches the details
    ''' for the distinct NUM_DOC values, and links header to detail by UUID in one DataSet.
    ''' </summary>
    Public Function LoadPendientes() As DataTable

        Try

            '############################################################################################
            ' Crear DS de cancelaciones pendientes 
            Dim dsCancelacionesPendientes As New DataSet
            Dim ObjBal As New CLS_FacturasCancelacion_BAL
            Dim dtHeaderPendientes As DataTable = ObjBal.GetCancelacionesPendientes(CLS_FacturasCancelacion_Info.eTipoCancelacion.Pendiente, True)
            Dim dtDetailPendientes As DataTable = Nothing

            If (dtHeaderPendientes IsNot Nothing) Then

                ' These columns are added when missing so that the grid and the callback's
                ' UPDATEROW and SETROWMESSAGE writes have somewhere to go.
                If (Not dtHeaderPendientes.Columns.Contains("Estatus")) Then
                    dtHeaderPendientes.Columns.Add("Estatus", GetType(String))
                End If

                If (Not dtHeaderPendientes.Columns.Contains("Mensaje")) Then
                    dtHeaderPendientes.Columns.Add("Mensaje", GetType(String))
                End If

                If (Not dtHeaderPendientes.Columns.Contains("CFDIEnProduccion")) Then
                    dtHeaderPendientes.Columns.Add("CFDIEnProduccion", GetType(Boolean))
                End If

                ' Se obtienen los detalles de la Cancelación
                Dim lstNUM_DOC As New List(Of Integer)

                Dim cGeneralConfig As CLS_GeneralConfigInfo = New CLS_GeneralConfigBAL().LoadGeneralConfiguracion()
                ' Outside production, the column is shown and the grid is grouped by it first;
                ' ResponderCancelacion has to skip the group rows this creates.
                If (Not cGeneralConfig.CFDIEnProduccion) Then
                    EnProduccionGridColumn.Visible = True
                    EnProduccionGridColumn.Group()
                    EnProduccionGridColumn.GroupIndex = 0
                End If

                '==================================================================================================
                ' Obtenemos todos los números de documento

                For Each nRow As DataRow In dtHeaderPendientes.Rows
                    ' Collects distinct non-null document numbers; header rows with NUM_DOC 5, 5,
                    ' 7 and DBNull produce the list [5, 7].
                    If ((Not IsDBNull(nRow("NUM_DOC"))) AndAlso (Not lstNUM_DOC.Contains(CInt(nRow("NUM_DOC"))))) Then
                        lstNUM_DOC.Add(CInt(nRow("NUM_DOC")))
                    End If
                    ' CInt assumes EstatusCancelacion is not DBNull; a null value would throw
                    ' here, and the Catch rethrows it prefixed with LoadPendientes.
                    Dim estatus As String = CLS_CancelacionCFDI.GetEstatusCancelacion(CType(CInt(nRow("EstatusCancelacion")), CLS_ComprobanteInfo.eEstatusCancelacion))
                    nRow("Estatus") = estatus
                    nRow("CFDIEnProduccion") = cGeneralConfig.CFDIEnProduccion
                Next

                dtDetailPendientes = ObjBal.GetCancelacionesDetails(lstNUM_DOC)
            End If

            ' The check comes after the If block, so the detail table is only needed, and is
            ' assumed non-null, when a header table exists.
            If (dtHeaderPendientes Is Nothing) Then Return Nothing

            dtHeaderPendientes.TableName = "Header"
            dtDetailPendientes.TableName = "Details"

            dsCancelacionesPendientes.Tables.Add(dtHeaderPendientes)
            dsCancelacionesPendientes.Tables.Add(dtDetailPendientes)

            ' The relation is added only when both key columns exist; passing False creates no
            ' constraints, so detail rows without a matching header are allowed.
            If (dtHeaderPendientes.Columns.Contains("UUID") AndAlso dtDetailPendientes.Columns.Contains("UUID_")) Then
                Dim HeaderAndDetailRelation As New DataRelation("FoliosConsumidos", dtHeaderPendientes.Columns("UUID"), dtDetailPendientes.Columns("UUID_"), False)
                dsCancelacionesPendientes.Relations.Add(HeaderAndDetailRelation)
            End If

            ' Returns the header table, which now belongs to the DataSet, so its relation stays
            ' available for master-detail display in the grid.
            Return dsCancelacionesPendientes.Tables("Header")

        Catch ex As Exception
            Throw New Exception(String.Format("LoadPendientes: {0}", ex.Message))
        End Try

    End Function

    Private Sub ResponderCancelacion(AceptarCancelacion As Boolean)

        If bEnableEvents Then
            ' Becomes True only when the worker thread has started, so Finally leaves
            ' bEnableEvents False until the worker's HIDELOADING step.
            Dim bEventsLock As Boolean = False
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor

            Try

                Dim dlgResult As DialogResult

                Dim lstSelectedRows As New List(Of DataRow)
                Dim arrSelectedRows As Integer() = FacturasGridView.GetSelectedRows()

                For Each nSelectedRow As Integer In arrSelectedRows
                    ' Group rows carry no DataRowView, so only data rows are collected.
                    If (Not FacturasGridView.IsGroupRow(nSelectedRow)) Then
                        Dim dtViewRow As DataRowView = DirectCast(FacturasGridView.GetRow(nSelectedRow), DataRowView)
                        lstSelectedRows.Add(dtViewRow.Row)
                    End If
                Next

                ' Returning here still runs Finally, which resets the cursor and releases the
                ' flag.
                If (dtCfdData Is Nothing) Then
                    MessageBox.Show(String.Format("No ha cargado un archivo para confirmar {0} de la cancelación", If(AceptarCancelacion, "la ACEPTACIÓN", "el RECHAZO")), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If

                If (lstSelectedRows.Count <= 0) Then
                    MessageBox.Show("No ha seleccionado ningún registro.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ElseIf (lstSelectedRows.Count = 1) Then
                    ' Confirmar cancelación
                    dlgResult = MessageBox.Show(String.Format("¿{0} la cancelación del comprobantes seleccionado?", If(AceptarCancelacion, "ACEPTA", "RECHAZA")), If(AceptarCancelacion, "ACEPTAR CANCELACIÓN", "RECHAZAR CANCELACIÓN"), MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
                Else
                    ' Confirmar cancelación
                    dlgResult = MessageBox.Show(String.Format("¿{0} la cancelación de todos los comprobantes seleccionados?", If(AceptarCancelacion, "ACEPTA", "RECHAZA")), If(AceptarCancelacion, "ACEPTAR CANCELACIÓN", "RECHAZAR CANCELACIÓN"), MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
                End If

                ' When nothing is selected, dlgResult keeps its default value, so no thread is
                ' started.
                If (dlgResult = DialogResult.Yes) Then
                    ' The lambda captures the selected rows and the dtCfdData loaded at this
                    ' moment for the worker.
                    Callback.RunMethod(New Thread(Sub() RespuestaMultiple(lstSelectedRows, dtCfdData, AceptarCancelacion)))
                    bEventsLock = True
                End If

            Catch ex As Exception
                MessageBox.Show(String.Format("ResponderCancelacion: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                Me.Cursor = Cursors.Default
                If Not bEventsLock Then bEnableEvents = True
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Runs on the worker thread and reaches the UI only through FireEvent; each row is validated
    ''' and answered independently.
    ''' </summary>
    Private Sub RespuestaMultiple(SelectedRows As List(Of DataRow), CfdData As DataTable, AceptarCancelacion As Boolean)
        Try
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SHOWLOADING"})

            ' SHOWLOADING has already been sent, so this failure still ends with ERROR and then
            ' HIDELOADING.
            If (CfdData Is Nothing) Then Throw New Exception("No ha cargado un archivo para validar la respuesta.")

            Dim cGeneralConfig As CLS_GeneralConfigInfo = Nothing
            Dim fBal As CLS_FacturasCancelacion_BAL = Nothing
            Dim cBal As CLS_CancelacionCFDI = Nothing
            ' This same text is passed to both the accept and the reject service call.
            Const strCancelacionTextos As String = "CancelaNET"

            fBal = New CLS_FacturasCancelacion_BAL
            cBal = New CLS_CancelacionCFDI
            cGeneralConfig = New CLS_GeneralConfigBAL().LoadGeneralConfiguracion()

            Dim cancelacionesExitosas As Integer = 0

            For nIndex As Integer = 0 To SelectedRows.Count - 1
                Dim nSelectedRow As DataRow = SelectedRows(nIndex)
                ' The per-row Try turns a failure into that row's message and lets the loop
                ' continue with the next row.
                Try

                    ' For 3 rows, the second gives CInt(100 * 2 / 3) = CInt(66.67) = 67 percent;
                    ' Math.Max keeps the divisor at least 1.
                    Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "PROGRESS", .MssgGral = "Espere un momento", .MssgDet = String.Format("Procesando {0} de {1}", (nIndex + 1), SelectedRows.Count), .IntValue = CInt(100 * (nIndex + 1) / Math.Max(1, SelectedRows.Count))})

                    ' Only checks that the UUID appears in the loaded file; the matched row's
                    ' contents are not used.
                    Dim rdRow() As DataRow = CfdData.Select(String.Format("UUID = '{0}'", nSelectedRow("UUID").ToString))

                    If ((rdRow Is Nothing) OrElse (rdRow.Length <= 0)) Then
                        Throw New Exception("El comprobante no se encuentra en el archivo cargado.")
                    End If

                    ' Reads the current record from storage so that only comprobantes still in the
                    ' Solicitada state can be answered.
                    Dim cInfo As CLS_FacturasCancelacion_Info = fBal.GetCancelacionInfo(nSelectedRow("UUID").ToString)

                    If (cInfo Is Nothing) Then
                        Throw New Exception("No se encontró el comprobante.")
                    ElseIf (cInfo.EstatusCancelacion <> CLS_ComprobanteInfo.eEstatusCancelacion.Solicitada) Then
                        Throw New Exception("El comprobante ya ha sido respondido o no se encuentra en proceso de cancelación.")
                    End If

                    Dim strMensaje As String = String.Empty
                    If (AceptarCancelacion) Then

                        ' Only in production is the real service called; otherwise the status is
                        ' left as it was and the row gets a test message.
                        If (cGeneralConfig IsNot Nothing) AndAlso (cGeneralConfig.CFDIEnProduccion) Then
                            ' Mandar a cancelar
                            cBal.AceptarCancelacion(cInfo.UUID, strCancelacionTextos)
                        Else
                            If (Not String.IsNullOrWhiteSpace(strMensaje)) Then strMensaje &= ", "
                            strMensaje &= String.Format("Prueba de Aceptación Completa.")
                        End If

                    Else

                        If (cGeneralConfig IsNot Nothing) AndAlso (cGeneralConfig.CFDIEnProduccion) Then
                            cBal.RechazarCancelacion(cInfo.UUID, strCancelacionTextos)
                        Else
                            If (Not String.IsNullOrWhiteSpace(strMensaje)) Then strMensaje &= ", "
                            strMensaje &= String.Format("Prueba de Rechazo Completa.")
                        End If

                    End If

                    ' Se busca el UUID para obtener un registro actualizado del comprobante 
                    cancelacionesExitosas += 1
                    ' Re-reads the record so the grid shows the status the service left behind.
                    cInfo = fBal.GetCancelacionInfo(cInfo.UUID)

                    Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "UPDATEROW", .Obj = nSelectedRow, .StrValue = strMensaje, .IntValue = CInt(cInfo.EstatusCancelacion)})

                Catch ex As Exception
                    Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SETROWMESSAGE", .Obj = nSelectedRow, .StrValue = ex.Message})
                End Try
            Next


            ' Final progress shows the count of rows that got a response; for example, 2 of 3
            ' gives Respondidos 2 de 3.
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "PROGRESS", .MssgGral = "Proceso finalizado", .MssgDet = String.Format("Respondidos {0} de {1}", cancelacionesExitosas, SelectedRows.Count), .IntValue = 100})

            ' The short pause lets the full progress bar show before the FINISHED dialog appears.
            Thread.Sleep(500)

            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FINISHED", .StrValue = String.Format("Proceso finalizado.{0}Respondidos {1} de {2}", vbNewLine, cancelacionesExitosas, SelectedRows.Count)})

        Catch ex As Exception
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .StrValue = String.Format("RespuestaMultiple: {0}", ex.Message)})
        Finally
            ' Always sent, even after an error, so the splash is hidden and bEnableEvents is
            ' released.
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "HIDELOADING"})
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when a table is loaded and it has the UUID column, which is the key
    ''' RespuestaMultiple filters on; otherwise it tells the user why and returns False.
    ''' </summary>
    Private Function CheckFields() As Boolean
        If (dtCfdData Is Nothing) Then
            MessageBox.Show("No se ha cargado correctamente la información.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If

        If (Not dtCfdData.Columns.Contains("UUID")) Then
            MessageBox.Show("La columna <UUID> es requerida.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If

        Return True
    End Function

End Class
End Namespace
