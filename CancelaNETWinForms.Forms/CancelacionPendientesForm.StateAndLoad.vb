' Sets up and fills a form that lists pending invoice cancellations, either ones the company
' issued or ones it received, depending on TipoPendiente. The constructor upper-cases the grid's
' field names. The Load handler reads the XML configuration, adjusts the title, captions and
' buttons, and auto-completes voucher data per project for received invoices. It then starts
' LoadPendientes on a background thread through Callback. GetUUIDLoanded scans a loaded invoice
' table, reporting progress through Callback events. It groups UUIDs by RFC into
' LoadedUUIDsDictionary and uses TheRecordHasFieldsToFill to record rows with missing data in
' listOfRecordsWithEmptyFields.
Imports System.Threading
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraSplashScreen
Imports LORVAVEX.MINETRA.Satelites.CancelaNET
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.Controls
Imports System.IO
Partial Public Class CancelacionPendientesForm
    Inherits eBookGeneralRibbonForm

    ''' <summary>
    ''' Maps an RFC (the issuer's for Emitidos, the receiver's otherwise) to the UUIDs found for it;
    ''' GetUUIDLoanded only appends to it, so rescanning the same table adds the same UUIDs again.
    ''' </summary>
    Private LoadedUUIDsDictionary As New Dictionary(Of String, List(Of String))

    Public WithEvents SatBrowserHide As WebBrowser
    Public exitprocess As Boolean = False
    Dim CancelacionBAL As New CLS_CancelacionCFDI
    Dim path As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LogWSC")
    Dim BitProcessAuto As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LOGSAT")
    Private splash As SplashScreenManager = New SplashScreenManager(Me, GetType(WaitForm1), True, False)
    Public generarlog As Boolean = True
    ''' <summary>
    ''' Starts True and is set False only when GetUUIDLoanded finishes its scan without an
    ''' exception.
    ''' </summary>
    Dim isLoadEvent As Boolean = True
    ''' <summary>
    ''' Holds the UUID text of each row that TheRecordHasFieldsToFill flags; a row whose UUID is
    ''' DBNull contributes an empty string, because DBNull converts to "".
    ''' </summary>
    Dim listOfRecordsWithEmptyFields As New List(Of String)
    Private ProjectId As String = LORVAVEX.PROCNASA.[GLOBAL].CONFIG.ProjectCode

    Public Property TipoPendiente As CLS_FacturasCancelacion_Info.eTipoCancelacion
    Public Property EnviarUUID As String
    Public Property ContAuto As Integer
    Public Property ProjectandUUIDs As New Dictionary(Of String, String)
    Public Property Project As String
    Public Property isWSC As Boolean
    Public Property ProcessAuto As Boolean
    Public Property ExecuteClic As Boolean

    Public Sub New()
        InitializeComponent()
        'Se obliga a usar mayusculas en properties
        For Each column As Columns.GridColumn In FacturasGridView.Columns
            ' Trim runs after ToUpper, so stray spaces in designer field names cannot break the
            ' match with the upper-case column names used elsewhere, such as "UUID".ToUpper().
            column.FieldName = column.FieldName.ToUpper.Trim()
            'Si tiene sumarios les da mayuscula
            For Each columnSummary As GridColumnSummaryItem In column.Summary
                columnSummary.FieldName = columnSummary.FieldName.ToUpper.Trim
            Next
        Next
        ' The preview field is upper-cased like the columns but is not trimmed.
        FacturasGridView.PreviewFieldName = FacturasGridView.PreviewFieldName.ToUpper()
    End Sub

    Private Sub CancelacionPendientesForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Guards against re-entry while loading; the Finally block sets bEnableEvents back to True
        ' even when loading fails.
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            EnviarUUID = String.Empty
            ContAuto = 0
            Try
                FormNameBarStaticItem.Caption = Me.Name
                ' Callback must exist before LoadPendientes starts, because GetUUIDLoanded reports
                ' progress and errors through it.
                LoadingSplash = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.FromThread, HorzAlignment.Center)
                Callback = New CLS_BackgroundCallBack
                AddHandler Callback.GralCallBack, AddressOf callback_GralCallBack
                'Cargar datos de configuración
                Me.LoadXMLConfig()
                'Si hay más de una empresa cambiar el titulo
                If CancelacionConfigInfo IsNot Nothing AndAlso CancelacionConfigInfo.ProjectsConfig IsNot Nothing Then
                    ' Example: a single project config appends "[<its RFC>]" to the title, two or
                    ' more append "[MULTIEMPRESA]", and an empty list leaves the title unchanged.
                    If CancelacionConfigInfo.ProjectsConfig.Count = 1 Then
                        Me.Text = Me.Text + String.Format("[{0}]", CancelacionConfigInfo.ProjectsConfig(0).RFC)
                    ElseIf CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
                        Text = Text + "[MULTIEMPRESA]"
                    End If
                End If
                'Titulo de la consulta, etc
                Select Case TipoPendiente
                    Case CLS_FacturasCancelacion_Info.eTipoCancelacion.Emitidos
                        FacturasGridView.ViewCaption = "Cancelaciones pendientes por respuesta de lo clientes"
                        ' Issued invoices are grouped by issuer RFC; received ones are grouped by
                        ' receiver RFC, and the acknowledgement XML button is hidden for them.
                        RFCEmisorGridColumn.GroupIndex = 0
                        RFCEmisorGridColumn.Group()
                    Case CLS_FacturasCancelacion_Info.eTipoCancelacion.Recibidos
                        FacturasGridView.ViewCaption = "Cancelaciones pendientes por responder a los proveedores"
                        RFCReceptorGridColumn.GroupIndex = 0
                        RFCReceptorGridColumn.Group()
                        VerAcuseXmlBarButtonItem.Visibility = BarItemVisibility.Never
                End Select

                LabelControlConsulta.Text = "Última consulta: " + Me.GetLastVerify()

                ' The accept and reject buttons appear for every type except Emitidos.
                ShowButtonsForResponse(TipoPendiente <> CLS_FacturasCancelacion_Info.eTipoCancelacion.Emitidos)

                'Auto completa comprobantes.
                For Each config99 As CancelacionConfigProjectsConfig In CancelacionConfigInfo.ProjectsConfig
                    ' After the loop, Project holds the id of the last configured project;
                    ' ChangeConfig99Connection is called with each id before that project's
                    ' auto-completion.
                    Me.ChangeConfig99Connection(config99.ProjectId)
                    Project = config99.ProjectId

                    If TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Recibidos Then
                        Dim _CancelacionBAL As New CLS_CancelacionCFDI
                        InstanceCancelacionCFDI(_CancelacionBAL)
                        ' An empty or missing DataSource uses the business class's own
                        ' auto-completion; otherwise the form's overload receives the DataSource.
                        If String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.DataSource) Then
                            _CancelacionBAL.AutoCompletarInformacionComprobantes()
                        Else
                            AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
                        End If
                    End If
                Next
                ' LoadPendientes runs on its own thread, so the SAT login and the layout restore
                ' below proceed without waiting for the data.
                Callback.RunMethod(New Thread(Sub()
                                                  Call LoadPendientes(True)
                                              End Sub))
                If isWSC Then
                    LOG("se loguea en el SAT")
                    LoginSat()
                End If

                'Carga de layout
                Try
                    ' The saved layout is keyed by form name and the numeric TipoPendiente, so
                    ' issued and received views keep separate layouts; any restore failure is
                    ' ignored and loading continues.
                    Dim layout As New CLS_xtraGridControl
                    layout.RestoreDevexpressLayout(Me.Name, CInt(TipoPendiente), FacturasGridView)
                Catch

                End Try

            Catch ex As Exception
                ' In automatic mode the error is logged and the form closes silently; in WSC mode
                ' the form closes and the message is still shown; otherwise only the message is
                ' shown.
                If ProcessAuto = True Then
                    Call BitProcessAutomatic(ex.Message)
                    Me.Close()
                Else
                    If isWSC = True Then
                        Me.Close()
                    End If
                    MessageBox.Show(String.Format("xCNP180000_Load: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If

            Finally
                Cursor = Cursors.Default
                bEnableEvents = True
                If ExecuteClic = True Then
                    ' The flag is cleared before the click so the query fires once per load, and
                    ' only after bEnableEvents has been restored.
                    ExecuteClic = False
                    Call ConsultarPendientesBarButtonItem.PerformClick()
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Cuando la consulta se hace para cancelación de facturas que recibió la empresa
    ''' entonces solo tiene las opciones de Cancelar y negar la cancelacion
    ''' </summary>
    Private Sub ShowButtonsForResponse(ByVal show As Boolean)
        AceptarCancelacionBarButtonItem.Visibility = If(
            show = True,
            BarItemVisibility.Always,
            BarItemVisibility.Never)
        RechazarCancelacionBarButtonItem.Visibility = If(
            show = True,
            BarItemVisibility.Always,
            BarItemVisibility.Never)
    End Sub

    ''' <summary>
    ''' Runs on the loading thread and touches the UI only through Callback events: SHOWLOADING
    ''' first, then one PROGRESS per row, ERROR on an exception and HIDELOADING last.
    ''' </summary>
    Public Sub GetUUIDLoanded(dtFacturas As DataTable)
        Try
            Callback.FireEvent(New CLS_BackgroundResponseInfo() With {
                     .StepCustom = "SHOWLOADING"
                })

            If dtFacturas IsNot Nothing AndAlso dtFacturas.Rows.Count > 0 Then
                Dim i = 0
                For Each dr As DataRow In dtFacturas.Rows
                    Callback.FireEvent(New CLS_BackgroundResponseInfo() With {
                        .StepCustom = "PROGRESS",
                        .MssgGral = "Espere un momento",
                        .MssgDet = String.Format("Obteniendo UUID de documentos {0} de {1}", i + 1, dtFacturas.Rows.Count),
                        .IntValue = CInt((100 * (i + 1)) / Math.Max(1, dtFacturas.Rows.Count))
                    })
                    ' The grouping key follows TipoPendiente: issuer RFC for Emitidos and receiver
                    ' RFC for Recibidos, matching the grid grouping set in Load.
                    Dim rfcproveedor = dr(If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Emitidos,
                                               "RFCEmisor".ToUpper(), "RFCReceptor".ToUpper())).ToString()
                    Dim uuid = dr("UUID".ToUpper()).ToString()
                    ' A row is flagged before the UUID check, so a row missing its UUID is still
                    ' recorded as an empty string.
                    If TheRecordHasFieldsToFill(dr) = True Then listOfRecordsWithEmptyFields.Add(uuid)
                    ' Rows without a UUID are left out of the dictionary, so each RFC's list holds
                    ' only non-blank UUIDs.
                    If Not IsDBNull(dr("UUID".ToUpper())) AndAlso Not String.IsNullOrWhiteSpace(dr("UUID".ToUpper())) Then
                        If LoadedUUIDsDictionary.ContainsKey(rfcproveedor) Then
                            LoadedUUIDsDictionary.Item(rfcproveedor).Add(uuid)
                        Else
                            LoadedUUIDsDictionary.Add(rfcproveedor, New List(Of String) From {uuid})
                        End If
                    End If
                    i += 1
                Next
            End If
            ' Not reached when an exception occurs, so isLoadEvent stays True after a failed scan.
            isLoadEvent = False
        Catch ex As Exception
            Callback.FireEvent(New CLS_BackgroundResponseInfo() With {
                         .StepCustom = "ERROR",
                         .StrValue = String.Format("LoadPendientes: {0}", ex.Message)
                    })
        Finally
            ' Always fired, so the loading indicator shown at the start is hidden on both success
            ' and error.
            Callback.FireEvent(New CLS_BackgroundResponseInfo() With {
                     .StepCustom = "HIDELOADING"
                })
        End Try
    End Sub

    ''' <summary>
    ''' Checks the columns in a fixed order and returns True at the first missing value. Text fields
    ''' fail when DBNull or blank, while the two dates and Total fail only when DBNull.
    ''' FolioSustitucion is needed only when MotivoSAT is "01". Example: MotivoSAT "02" with an
    ''' empty FolioSustitucion returns False if everything else is filled.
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
        ElseIf IsDBNull(row("Estatus")) OrElse String.IsNullOrWhiteSpace(row("Estatus").ToString) Then
            Return True
        ElseIf IsDBNull(row("MotivoSAT")) OrElse String.IsNullOrWhiteSpace(row("MotivoSAT").ToString) Then
            Return True
        ElseIf row("MotivoSAT") = "01" AndAlso (IsDBNull(row("FolioSustitucion")) OrElse String.IsNullOrWhiteSpace(row("FolioSustitucion").ToString)) Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
