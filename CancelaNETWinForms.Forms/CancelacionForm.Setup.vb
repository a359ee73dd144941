' Prepares the pending-cancellations form and gathers the UUIDs of the invoices it shows. The
' constructor upper-cases the grid's field names. Load then reads the configuration, sets the
' caption, grouping and buttons from TipoPendiente, and for received requests auto-completes data
' per project. After that it hands LoadPendientes to Callback on a new thread, logs into the SAT
' when isWSC is set, and restores the saved grid layout. GetUUIDLoanded walks a table of invoices,
' reports progress through CallbackLoadedUUID and collects distinct UUIDs per RFC. The properties
' at the end carry the mode flags that Load reads.
Imports eBook.CFDI
Imports eBook.Data
Imports eBook.Cancelacion
Imports System.Threading
Imports DevExpress.XtraGrid.Columns
Imports eBook.WinForms.Common
Imports LORVAVEX.PROCNASA.Controls
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports LORVAVEX.MINETRA.Satelites
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.DAL
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.dm
Imports System.IO
Imports DevExpress.XtraSplashScreen
Imports LORVAVEX.MINETRA.Satelites.Facturakp001.dm
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.Core.dm

Partial Public Class CancelacionForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    ''' <summary>
    ''' Key is the emitter RFC for Emitidas and the receptor RFC otherwise; each list holds
    ''' distinct, non-blank UUIDs. It is filled by GetUUIDLoanded and is not cleared in this file.
    ''' </summary>
    Private LoadedUUIDsDictionary As New Dictionary(Of String, List(Of String))
    Public WithEvents SatBrowserHide As System.Windows.Forms.WebBrowser
    Public exitprocess As Boolean = False
    Dim CancelacionBAL As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_CancelacionCFDI
    Dim path As String = System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "LogWSC")
    Dim BitProcessAuto As String = System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "LOGSAT")
    Dim splash As New SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)
    Public generarlog As Boolean = True
    ''' <summary>
    ''' UUIDs of rows that TheRecordHasFieldsToFill flags, kept without duplicates. Rows with a null
    ''' UUID add the text of DBNull, so all of them share a single entry.
    ''' </summary>
    Private listOfRecordsWithEmptyFields As New List(Of String)
    Dim WaitTime As Integer = 60000

    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        'Convierte los nombres de los campos de la fuente de datos
        'en mayúsculas para que estos sean compatibles con DevExpress.
        For Each column As GridColumn In FacturasGridView.Columns
            ' Field names must be upper case to match the data source columns, and Trim drops
            ' stray spaces.
            column.FieldName = column.FieldName.ToUpper().Trim()
            ' Summary items keep their own field name, so they are renamed too or they would point
            ' at columns that no longer exist.
            For Each subItem As DevExpress.XtraGrid.GridColumnSummaryItem In column.Summary
                subItem.FieldName = subItem.FieldName.ToUpper().Trim()
            Next
        Next column
        FacturasGridView.PreviewFieldName = FacturasGridView.PreviewFieldName.ToUpper
    End Sub

    Private Sub CancelacionForm_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' The flag blocks re-entry while loading and is set back to True in Finally, even after an
        ' error.
        If bEnableEvents Then
            bEnableEvents = False
            Cursor = Cursors.WaitCursor

            ' Both values are reset on each load, whatever the caller set before.
            EnviarUUID = String.Empty
            ContAuto = 0

            Try

                FormNameBarStaticItem.Caption = Me.Name
                'Inicializa loadingSplas
                LoadingSplash = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.Gauge, DevExpress.Utils.HorzAlignment.Center)

                ' Two separate callbacks keep the pending-list events apart from the
                ' UUID-association progress events.
                Callback = New CLS_BackgroundCallBack
                AddHandler Callback.GralCallBack, AddressOf callback_GralCallBack
                'Inicializa loadingSplas de uuids
                LoadingSplashLoadedUUID = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.Gauge, DevExpress.Utils.HorzAlignment.Center)

                CallbackLoadedUUID = New CLS_BackgroundCallBack
                AddHandler CallbackLoadedUUID.GralCallBack, AddressOf callback_GralCallBackLoadedUUID


                'Leer archivo de configuración
                LoadXMLConfig()

                ' One project adds "[RFC]" to the caption, more than one adds "[MULTIEMPRESA]",
                ' and zero adds nothing.
                If CancelacionConfigInfo IsNot Nothing AndAlso CancelacionConfigInfo.ProjectsConfig IsNot Nothing Then
                    If CancelacionConfigInfo.ProjectsConfig.Count = 1 Then
                        Text += String.Format("[{0}]", CancelacionConfigInfo.ProjectsConfig.Item(0).RFC)
                    ElseIf CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
                        Text += "[MULTIEMPRESA]"
                    End If
                End If

                Select Case TipoPendiente
                    ' Emitted invoices are grouped by emitter RFC.
                    Case CLS_FacturasCancelacion_Info.eTipoCancelacion.Emitidas
                        FacturasGridView.ViewCaption = "Cancelaciones pendientes por respuesta de lo clientes"
                        RFCEmisorGridColumn.GroupIndex = 0
                        RFCEmisorGridColumn.Group()

                    ' Received requests are grouped by receptor RFC, and the XML acknowledgment
                    ' button is hidden.
                    Case CLS_FacturasCancelacion_Info.eTipoCancelacion.Recibidas
                        FacturasGridView.ViewCaption = "Cancelaciones pendientes por responder a los proveedores"
                        RFCReceptorGridColumn.GroupIndex = 0
                        RFCReceptorGridColumn.Group()
                        VerAcuseXmlBarButtonItem.Visibility = DevExpress.XtraBars.BarItemVisibility.Never

                End Select

                LabelControlConsulta.Text = "Última consulta: " & GetLastVerify()
                'Muestra u oculta los botones de respuesta
                ShowButtonsForResponse(Not TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Emitidas)

                ' If ProjectsConfig is Nothing this loop throws, and the Catch below handles it.
                ' After the loop, Project holds the last project's id.
                For Each item As CancelacionConfigProjectsConfig In CancelacionConfigInfo.ProjectsConfig
                    ' The connection is switched before Project is set and before any
                    ' auto-complete runs for that project.
                    ChangeConfig99Connection(item.ProjectId)
                    Project = CStr(item.ProjectId)

                    If TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Recibidas Then
                        Dim _BalCFDI As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_CancelacionCFDI
                        InstanceCancelacionCFDI(_BalCFDI)


                        ' With no DataSource configured, the business layer's own auto-complete
                        ' runs; otherwise the form's overload runs with that source.
                        If String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.DataSource) Then
                            _BalCFDI.AutoCompletarInformacionComprobantes()
                        Else
                            AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
                        End If

                    End If
                Next

                ' The pending-list load is wrapped in a Thread and passed to Callback.RunMethod;
                ' its events arrive through callback_GralCallBack.
                Callback.RunMethod(New Thread(Sub()
                                                  LoadPendientes(True)
                                              End Sub))
                If isWSC Then
                    LOG("se loguea en el SAT")
                    LoginSat()
                End If

                ' Layout errors are swallowed so a bad saved layout cannot abort the load. The
                ' layout is keyed by form name plus TipoPendiente.
                Try
                    Dim xtraGridControl As New CLS_xtraGridControl
                    xtraGridControl.RestoreDevexpressLayout(Name, CStr(TipoPendiente), FacturasGridView)
                Catch ex As Exception
                End Try

            Catch ex As Exception
                ' In automatic mode the error goes to BitProcessAutomatic and the form closes with
                ' no dialog. In WSC mode the form closes and the message is still shown.
                If ProcessAuto = True Then
                    BitProcessAutomatic(ex.Message)
                    Me.Close()
                Else
                    If isWSC Then
                        Me.Close()
                    End If
                    MessageBox.Show(String.Format("CancelacionForm_Load: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If

            Finally
                Cursor = Cursors.Default
                bEnableEvents = True
                ' The flag is cleared before PerformClick, so the query runs only once, after
                ' events are enabled again.
                If ExecuteClic Then
                    ExecuteClic = False
                    Me.ConsultarPendientesBarButtonItem.PerformClick()
                End If
            End Try
        End If
    End Sub
    '' MUESTRA O OCULTA BOTON
    Private Sub ShowButtonsForResponse(ByVal show As Boolean)
        AceptarCancelacionBarButtonItem.Visibility = If(show, DevExpress.XtraBars.BarItemVisibility.Always, DevExpress.XtraBars.BarItemVisibility.Never)
        RechazarCancelacionBarButtonItem.Visibility = If(show, DevExpress.XtraBars.BarItemVisibility.Always, DevExpress.XtraBars.BarItemVisibility.Never)
    End Sub


    ''' <summary>
    ''' Rows are processed in order, and a failure on any row stops the loop and is reported as an
    ''' ERROR step instead of being thrown. HIDELOADING is fired in Finally in every case.
    ''' </summary>
    Public Sub GetUUIDLoanded(ByVal dtFacturas As DataTable)
        Try
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SHOWLOADING"})

            If dtFacturas IsNot Nothing AndAlso dtFacturas.Rows.Count > 0 Then
                Dim i As Integer = 0

                For Each row As DataRow In dtFacturas.Rows
                    'Muestra el progreso de la asociación de CFDI en el loading.
                    CallbackLoadedUUID.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "PROGRESS",
                                                                                      .MssgGral = "Espere un momento",
                                                                                      .MssgDet = String.Format("Obteniendo UUID de documentos {0} de {1}", i + 1, dtFacturas.Rows.Count),
                                                                                      .IntValue = CInt((100 * (i + 1)) / Math.Max(1, dtFacturas.Rows.Count))})

                    ' The dictionary key column follows TipoPendiente, matching the grouping
                    ' chosen in Load.
                    Dim rfcEmisor = row(If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Emitidas, "RFCEmisor".ToUpper(), "RFCReceptor".ToUpper)).ToString
                    Dim UUID = row("UUID".ToUpper).ToString

                    ' Incomplete rows are recorded but still go through the UUID step below.
                    If TheRecordHasFieldsToFill(row) Then

                        ' The list is recreated if it was set to Nothing, so the first flagged
                        ' UUID is never lost.
                        If listOfRecordsWithEmptyFields Is Nothing Then
                            listOfRecordsWithEmptyFields = New List(Of String)
                            listOfRecordsWithEmptyFields.Add(UUID)

                        ElseIf Not listOfRecordsWithEmptyFields.Contains(UUID) Then
                            listOfRecordsWithEmptyFields.Add(UUID)
                        End If

                    End If

                    ' Only rows with a non-null, non-blank UUID reach the dictionary.
                    If Not IsDBNull(row("UUID".ToUpper)) AndAlso Not String.IsNullOrWhiteSpace(CType(row("UUID".ToUpper), String)) Then
                        If LoadedUUIDsDictionary.ContainsKey(rfcEmisor) Then
                            If Not LoadedUUIDsDictionary.Item(rfcEmisor).Contains(UUID) Then
                                LoadedUUIDsDictionary.Item(rfcEmisor).Add(UUID)
                            End If
                        Else
                            LoadedUUIDsDictionary.Add(rfcEmisor, New List(Of String) From {UUID})
                        End If
                    End If

                    i += 1
                Next
            End If

        Catch ex As Exception
            CallbackLoadedUUID.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .StrValue = String.Format("GetUUIDLoanded: {0}", ex.Message)})
        Finally
            CallbackLoadedUUID.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "HIDELOADING"})
        End Try

    End Sub

    ''' <summary>
    ''' Returns True at the first missing value. Text fields count as missing when null or blank,
    ''' while FechaEmision, FechaSolicitudCancelacion and Total are checked only for DBNull. Only
    ''' the UUID column name is upper-cased here; the others are used as written.
    ''' </summary>
    Function TheRecordHasFieldsToFill(row As DataRow) As Boolean

        If IsDBNull(row("UUID".ToUpper)) OrElse String.IsNullOrWhiteSpace(row("UUID".ToUpper).ToString) Then
            Return True
        ElseIf IsDBNull(row("RFCEmisor")) OrElse String.IsNullOrWhiteSpace(row("RFCEmisor").ToString) Then
            Return True
        ElseIf IsDBNull(row("EmisorRazonSocial")) OrElse String.IsNullOrWhiteSpace(row("EmisorRazonSocial").ToString) Then
            Return True
        ElseIf IsDBNull(row("RFCReceptor")) OrElse String.IsNullOrWhiteSpace(row("RFCReceptor").ToString) Then
            Return True
        ElseIf IsDBNull(row("ReceptorRazonSocial")) OrElse String.IsNullOrWhiteSpace(row("ReceptorRazonSocial").ToString) Then
            Return True
        ElseIf IsDBNull(row("FechaEmision")) Then
            Return True
        ElseIf IsDBNull(row("FechaSolicitudCancelacion")) Then
            Return True
        ElseIf IsDBNull(row("Total")) Then
            Return True
        Else
            Return False
        End If

    End Function


    ''' <summary>
    ''' Set before the form loads. It decides the caption, grouping, buttons, the RFC key column and
    ''' whether auto-complete runs.
    ''' </summary>
    Public Property TipoPendiente() As CLS_FacturasCancelacion_Info.eTipoCancelacion
        Get
            Return Me._TipoPendiente
        End Get
        Set(value As CLS_FacturasCancelacion_Info.eTipoCancelacion)
            Me._TipoPendiente = value
        End Set
    End Property
    ''' <summary>
    ''' Cleared to an empty string in Load.
    ''' </summary>
    Public Property EnviarUUID() As String
        Get
            Return Me._EnviarUUID
        End Get
        Set(value As String)
            Me._EnviarUUID = value
        End Set
    End Property

    ''' <summary>
    ''' Reset to 0 in Load.
    ''' </summary>
    Public Property ContAuto() As Integer
        Get
            Return Me._ContAuto
        End Get
        Set(value As Integer)
            Me._ContAuto = value
        End Set
    End Property

    Private _ProjectandUUIDs As New Dictionary(Of String, String)
    Public Property ProjectandUUIDs As Dictionary(Of String, String)
        Get
            Return _ProjectandUUIDs
        End Get
        Set(value As Dictionary(Of String, String))
            _ProjectandUUIDs = value
        End Set
    End Property
    ''' <summary>
    ''' Load overwrites it with each configured project id in turn.
    ''' </summary>
    Public Property Project As String
        Get
            Return _Project
        End Get
        Set(value As String)
            _Project = value
        End Set
    End Property
    ''' <summary>
    ''' When True, Load logs into the SAT, and a load error closes the form.
    ''' </summary>
    Public Property isWSC As Boolean
        Get
            Return _isWSC
        End Get
        Set(value As Boolean)
            _isWSC = value
        End Set
    End Property
    ''' <summary>
    ''' When True, load errors are written through BitProcessAutomatic instead of shown, and the
    ''' form closes.
    ''' </summary>
    Public Property ProcessAuto As Boolean
        Get
            Return _ProcessAuto
        End Get
        Set(value As Boolean)
            _ProcessAuto = value
        End Set
    End Property

    ''' <summary>
    ''' One-shot request to run the pending query right after Load; Load clears it before clicking.
    ''' </summary>
    Public Property ExecuteClic As Boolean
        Get
            Return _ExecuteClic
        End Get
        Set(value As Boolean)
            _ExecuteClic = value
        End Set
    End Property
End Class
