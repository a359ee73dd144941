' Loads the cancellation requests for a caller-supplied list of UUIDs into a grid. It lets the
' user stamp a reason and e-mails onto every row, then sends the table off to be answered. Loading
' and answering run on threads started through Callback.RunMethod. The worker reports by firing
' CLS_BackgroundResponseInfo steps, and Callback_GralCallBack switches on each step's StepCustom
' string to show the splash, bind the grid, update a row or finish. dtSolicitudes is the shared
' state: Load builds its columns, ObtenerSolicitudes fills it, Apply edits it and Accept hands it
' to CLS_Cancelacion_BAL.
Imports System.Threading
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.Controls

Public Class CancelacionResponseForm
#Region "Fases"

#Region "Variables"
    'Propiedades del Formulario
    'Runtimes
    Private Callback As CLS_BackgroundCallBack
    ''' <summary>
    ''' Created in Load; only the callback handler shows and hides it.
    ''' </summary>
    Private LoadingSplash As CTRL_LoadingSplash
    ''' <summary>
    ''' Written only by LoadSolicitudes. The table-based path through ObtenerSolicitudes never reads
    ''' it.
    ''' </summary>
    Private Solicitudes As List(Of CLS_FacturasCancelacion_Info)
    ''' <summary>
    ''' Created once in Load and reused by the Accept button, so Accept depends on Load having run
    ''' first.
    ''' </summary>
    Private CancelacionBAL As CLS_Cancelacion_BAL


    'Parametros
    Private _AceptarSolicitudes As Boolean
    Private _dtSolicitudes As DataTable
    Private _UUIDs As List(Of String)


#End Region
#Region "Propiedades"

    ''' <summary>
    ''' Passed unchanged to ReponderSolicitudesCancelacion when the user accepts, so the caller must
    ''' set it before showing the form.
    ''' </summary>
    Public Property AceptarSolicitudes As Boolean
        Get
            Return _AceptarSolicitudes
        End Get
        Set(value As Boolean)
            _AceptarSolicitudes = value
        End Set
    End Property

    ''' <summary>
    ''' Load replaces this table with a freshly configured one, so any table a caller assigns before
    ''' the form loads is discarded.
    ''' </summary>
    Public Property dtSolicitudes As DataTable
        Get
            Return _dtSolicitudes
        End Get
        Set(value As DataTable)
            _dtSolicitudes = value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before the form loads: ObtenerSolicitudes loops over it on the worker thread. A
    ''' Nothing list throws there and comes back as an ERROR step.
    ''' </summary>
    Public Property UUIDs As List(Of String)
        Get
            Return _UUIDs
        End Get
        Set(value As List(Of String))
            _UUIDs = value
        End Set
    End Property

#End Region

#End Region
#Region "Controles"

    Private Sub CancelacionResponseForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ' Ignores a re-entrant Load while another step has events disabled.
            If bEnableEvents = False Then
                Return
            End If
            bEnableEvents = False
            Cursor = Cursors.WaitCursor
            FormNameBarStaticItem.Caption = Me.Name
            LoadingSplash = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.Cogs, DevExpress.Utils.HorzAlignment.Default)
            Callback = New CLS_BackgroundCallBack
            AddHandler Callback.GralCallBack, AddressOf Callback_GralCallBack


            CancelacionBAL = New CLS_Cancelacion_BAL

            ' Gives the table its columns before the worker starts adding rows to it.
            dtSolicitudes = CancelacionBAL.ConfiguracionTablaComprobantes()

            Callback.RunMethod(New Thread(AddressOf ObtenerSolicitudes))
        Catch ex As Exception
            MessageBox.Show($"CancelacionResponseForm_Load:{ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            ' Runs as soon as the thread has been handed to RunMethod, not when loading ends. From
            ' then on, the SHOWLOADING, FINISHED and ERROR steps manage the flag and cursor.
            bEnableEvents = True
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub AplicarSimpleButton_Click(sender As Object, e As EventArgs) Handles AplicarSimpleButton.Click
        Try

            ' Only the reason is required. Both e-mail boxes may be empty; an empty supplier
            ' box keeps each row's supplier e-mail.
            If String.IsNullOrWhiteSpace(MotivoTextBox.Text) Then
                Throw New Exception("Debe Ingresar un motivo de cancelación")
            End If


            ' Overwrites every row, including any edits made in the grid, except that a blank
            ' supplier box keeps the e-mail loaded from the supplier records or edited there.
            For Each row As DataRow In dtSolicitudes.Rows
                ' The internal e-mail is written even when its box is blank, which clears any
                ' earlier value.
                row("CorreoInterno") = EmailTextEdit.Text
                If Not String.IsNullOrWhiteSpace(CorreosProveedoresTextEdit.Text) Then row("EmailEmisor") = CorreosProveedoresTextEdit.Text
                row("MotivoCancelacion") = MotivoTextBox.Text
            Next

            ' The boxes are cleared only after every row has been updated, so clearing them does
            ' not undo the values already copied into the table.
            MotivoTextBox.Text = String.Empty
            EmailTextEdit.Text = String.Empty
            CorreosProveedoresTextEdit.Text = String.Empty


            ' Resizes the columns to fit the longer text just written into the rows.
            SolicitudesComprobantesGridView.BestFitColumns()
        Catch ex As Exception
            MessageBox.Show(String.Format(ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub CancelarBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles CancelarBarButtonItem.ItemClick
        Me.Close()
    End Sub

    Private Sub AceptarBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles AceptarBarButtonItem.ItemClick
        Try
            Dim email As String = EmailTextEdit.Text
            Dim motivo As String = MotivoTextBox.Text


            ' Blocks a second submission while a load step still has the splash up and events
            ' disabled.
            If Not bEnableEvents Then
                Return
            End If

            ' Sends the whole table, including the reasons and e-mails from Apply, together with
            ' the same callback object whose events reach Callback_GralCallBack.
            Callback.RunMethod(New Thread(
            Sub() CancelacionBAL.ReponderSolicitudesCancelacion(Callback, dtSolicitudes, AceptarSolicitudes)))

        Catch ex As Exception
            MessageBox.Show($"AceptarBarButtonItem_ItemClick:{ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

#End Region
#Region "Metodos"
    Private Sub ObtenerSolicitudes()

        Try
            ' The first step raised switches the form into its busy state before any lookups
            ' start.
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SHOWLOADING", .MssgGral = "Por favor, espere un momento", .MssgDet = "Obteniendo Solicitudes"})

            Dim facturaCancelacionBAL As New CLS_FacturasCancelacion_BAL

            Dim proveedorBAL As New CLS_SupplierBAL

            ' Caches supplier e-mails by issuer RFC for this run. For example, with three UUIDs
            ' from the same RFC, GetEntityObjectByRfc is called once and the other two rows read
            ' the dictionary.
            Dim DiccionProveedores As New Dictionary(Of String, String)



            For Each UUID As String In UUIDs

                Dim CancelaInfo As New CLS_FacturasCancelacion_Info

                CancelaInfo = facturaCancelacionBAL.GetCancelacionInfo(UUID)

                If DiccionProveedores.ContainsKey(CancelaInfo.RFCEmisor) Then
                    CancelaInfo.EmailEmisor = DiccionProveedores(CancelaInfo.RFCEmisor)
                Else
                    Dim Proveedor As CLS_SupplierInfo = proveedorBAL.GetEntityObjectByRfc(CancelaInfo.RFCEmisor)

                    ' Only a found supplier with a non-blank e-mail is cached. Otherwise
                    ' EmailEmisor keeps what GetCancelacionInfo returned, and the lookup repeats
                    ' for the next UUID with that RFC.
                    If Proveedor IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(Proveedor.Email) Then

                        DiccionProveedores.Add(CancelaInfo.RFCEmisor, Proveedor.Email)
                        CancelaInfo.EmailEmisor = DiccionProveedores(CancelaInfo.RFCEmisor)

                    End If

                End If

                Dim dRow As DataRow = dtSolicitudes.NewRow

                dRow("NUM_DOC") = CancelaInfo.Id
                dRow("RFCEmisor") = CancelaInfo.RFCEmisor
                dRow("RFCReceptor") = CancelaInfo.RFCReceptor
                dRow("UUID") = CancelaInfo.UUID
                dRow("FechaSolicitud") = CancelaInfo.FechaSolicitud
                dRow("EmisorRazonSocial") = CancelaInfo.EmisorRazonSocial
                dRow("ReceptorRazonSocial") = CancelaInfo.ReceptorRazonSocial
                dRow("FechaEmision") = CancelaInfo.FechaEmision
                dRow("Total") = CancelaInfo.Total
                dRow("EstatusCancelacion") = CancelaInfo.EstatusCancelacion
                dRow("EmailEmisor") = CancelaInfo.EmailEmisor
                dRow("MotivoCancelacion") = CancelaInfo.MotivoCancelacion

                ' Rows are added on the worker thread before the grid is bound. The grid only
                ' receives the table through SETDATASOURCE.
                dtSolicitudes.Rows.Add(dRow)

            Next

            ' Hands over the same dtSolicitudes instance, so Apply, Accept and SETMESSAGE all work
            ' on the rows shown in the grid.
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SETDATASOURCE", .Obj = dtSolicitudes})

            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FINISHED"})
        Catch ex As Exception
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgError = $"LoadSolicitudes: {ex.Message}"})
        End Try
    End Sub
    Private Sub LoadSolicitudes()
        Try
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SHOWLOADING", .MssgGral = "Por favor, espere un momento", .MssgDet = "Obteniendo Solicitudes"})

            ' This local shadows the field, so the BAL created in Load is left untouched.
            Dim CancelacionBAL As New CLS_Cancelacion_BAL


            Solicitudes = CancelacionBAL.GetSolicitudes(UUIDs)

            ' Binds a list instead of dtSolicitudes, so later SETMESSAGE updates, which search the
            ' table, would not touch these rows.
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SETDATASOURCE", .Obj = Solicitudes})

            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FINISHED"})
        Catch ex As Exception
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgError = $"LoadSolicitudes: {ex.Message}"})
        End Try
    End Sub


    Private Sub Callback_GralCallBack(ByVal sender As Object, ByVal e As CLS_BackgroundResponse)
        Try
            ' Step names are matched exactly as case-sensitive strings. An unknown step is
            ' ignored.
            Select Case e.Response.StepCustom
                Case "ERROR"
                    Cursor = Cursors.Default
                    ' Re-enables events on failure so Load and Accept can run again.
                    bEnableEvents = True
                    If LoadingSplash.Visible Then LoadingSplash.Hide()
                    If Not String.IsNullOrWhiteSpace(e.Response.MssgError) Then
                        MessageBox.Show(e.Response.MssgError, "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                Case "SHOWLOADING"
                    bEnableEvents = False
                    Cursor = Cursors.WaitCursor
                    LoadingSplash.Show(e.Response.MssgGral, e.Response.MssgDet)
                Case "REFRESHDATASOURCE"
                    SolicitudesGridControl.RefreshDataSource()
                Case "SETDATASOURCE"
                    SolicitudesGridControl.DataSource = e.Response.Obj
                    SolicitudesGridControl.RefreshDataSource()
                    SolicitudesComprobantesGridView.ExpandAllGroups()
                    SolicitudesComprobantesGridView.BestFitColumns()
                Case "SETMESSAGE"

                    ' Apostrophes in the UUID are doubled so the filter stays valid. For example,
                    ' a value x'y becomes the filter UUID = 'x''y'.
                    Dim RowsComprobantes As DataRow() = dtSolicitudes.Select($"{"UUID"} = '{Replace(e.Response.MssgDet, "'", "''")}' ")

                    If RowsComprobantes IsNot Nothing AndAlso RowsComprobantes.Length > 0 Then
                        ' Only the first matching row is updated. MssgDet carries the UUID, while
                        ' MssgGral and StrValue carry the message and new status.
                        RowsComprobantes(0)("Mensaje") = e.Response.MssgGral
                        RowsComprobantes(0)("EstatusCancelacion") = e.Response.StrValue
                        SolicitudesGridControl.RefreshDataSource()
                    End If


                Case "FINISHED"
                    Cursor = Cursors.Default
                    bEnableEvents = True
                    If LoadingSplash.Visible Then LoadingSplash.Hide()
                    SolicitudesGridControl.RefreshDataSource()
                    ' The end-of-load FINISHED step carries no MssgGral, so no box is shown after
                    ' loading.
                    If Not String.IsNullOrWhiteSpace(e.Response.MssgGral) Then
                        MessageBox.Show(e.Response.MssgGral, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                Case "CLOSE"
                    Me.Close()
            End Select
        Catch ex As Exception
            MessageBox.Show(String.Format("callback_GralCallBack: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
#End Region

End Class
