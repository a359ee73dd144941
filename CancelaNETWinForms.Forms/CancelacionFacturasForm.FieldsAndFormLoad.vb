' The form's startup state and loading logic for a grid of pending invoice cancellations, in one
' of two modes chosen by TipoPendiente. The constructor creates business-layer helpers and
' upper-cases the grid's field names so they match upper-case data columns. Load sets the title
' and grouping, then either logs into the SAT for web-service clients or, for each configured
' project, switches the connection and autocompletes data before starting LoadPendientes on a
' background thread. GetUUIDLoanded groups row UUIDs by RFC into LoadedUUIDsDictionary and reports
' progress and errors as Callback events.
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports System.IO
Imports LORVAVEX
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak
Imports LORVAVEX.MINETRA.SAT.Satelites.CFDI.Common
Imports LORVAVEX.MINETRA.Satelites.eFacturas.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.eFacturas.EntityObjects
Imports LORVAVEX.PROCNASA.Seguridad.BusinessLayer

Partial Public Class CancelacionFacturasForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    Public Property TipoPendiente As CLS_FacturasCancelacion_Info.eTipoCancelacion
    Public Property EnviarUUID As String
    Public Property ContAuto As Integer
    ''' <summary>
    ''' Returns the backing list object itself rather than a copy, so callers see later changes and
    ''' can modify it.
    ''' </summary>
    Public ReadOnly Property LastConsultedUUIDs As List(Of String)
        Get
            Return m_LastConsultedUUIDs
        End Get

    End Property
    ''' <summary>
    ''' Keyed by RFC, each entry holding that RFC's UUIDs; nothing checks for duplicates, so
    ''' repeated calls with the same rows add the same UUID again.
    ''' </summary>
    Private LoadedUUIDsDictionary As Dictionary(Of String, List(Of String)) = New Dictionary(Of String, List(Of String))
    Public Sub New()
        InitializeComponent()
        ' Each helper is created only when it is still Nothing, so an instance that is already set
        ' is kept.
        If m_CertificateBAL Is Nothing Then
            m_CertificateBAL = New CLS_CertificadoBAL
        End If
        If m_GeneralConfigBAL Is Nothing Then
            m_GeneralConfigBAL = New CLS_GeneralConfigBAL
        End If
        gGeneralConfig = m_GeneralConfigBAL.LoadGeneralConfiguracion
        If m_CancelacionBAL Is Nothing Then
            m_CancelacionBAL = New CLS_FacturasCancelacion_BAL
        End If
        If m_ComprobanteBAL Is Nothing Then
            m_ComprobanteBAL = New CLS_ComprobanteBAL
        End If
        ' Column and summary field names are trimmed and upper-cased so they bind to data columns
        ' read in upper case, e.g. " rfcEmisor" becomes "RFCEMISOR", matching "RFCEmisor".ToUpper
        ' in GetUUIDLoanded.
        For Each gridColumn As GridColumn In FacturasGridView.Columns

            gridColumn.FieldName = gridColumn.FieldName.ToUpper.Trim

            For Each columnSum As GridColumnSummaryItem In gridColumn.Summary

                columnSum.FieldName = columnSum.FieldName.ToUpper.Trim

            Next
        Next
        ' The preview field is upper-cased but, unlike the columns, not trimmed.
        FacturasGridView.PreviewFieldName = FacturasGridView.PreviewFieldName.ToUpper
    End Sub

    Private Sub CancelacionFacturasForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Re-entry guard: the flag stays False for the whole load and is restored in Finally, so
        ' event handlers fired by the changes below return early.
        If Not Me.bEnableEvents Then Exit Sub

        Me.bEnableEvents = False
        Me.Cursor = Cursors.WaitCursor
        EnviarUUID = String.Empty
        ContAuto = 0
        Try

            Me.FormNameBarStaticItem.Caption = Me.Name

            'inicializa objetos *****************************************************************
            LoadingSplash = New PROCNASA.Controls.CTRL_LoadingSplash(Me, PROCNASA.Controls.CTRL_LoadingSplash.eLoadingType.DefaultTheme, DevExpress.Utils.HorzAlignment.Center)
            Callback = New PROCNASA.BackgroundTask.CLS_BackgroundCallBack
            AddHandler Callback.GralCallBack, AddressOf callback_GralCallBack
            LoadXMLConfig()
            ' Title suffix: one project adds its RFC in brackets, more than one adds
            ' "[MULTIEMPRESA]", and zero or missing config leaves the title unchanged.
            If CancelacionConfigInfo IsNot Nothing AndAlso CancelacionConfigInfo.ProjectsConfig IsNot Nothing Then

                If CancelacionConfigInfo.ProjectsConfig.Count = 1 Then

                    Me.Text &= String.Format("[{0}]", CancelacionConfigInfo.ProjectsConfig.Item(0).RFC)

                ElseIf CancelacionConfigInfo.ProjectsConfig.Count > 1 Then

                    Me.Text &= "[MULTIEMPRESA]"

                End If
            End If


            ' Client-response mode groups by issuer RFC; provider-response mode groups by receiver
            ' RFC and hides the acknowledgement XML button. Any other value keeps the default grid
            ' layout.
            Select Case TipoPendiente

                Case CLS_FacturasCancelacion_Info.eTipoCancelacion.PorRespuesestaDelCliente

                    Me.FacturasGridView.ViewCaption = "Cancelaciones pendientes por respuesta de lo clientes"
                    Me.RFCEmisorGridColumn.GroupIndex = 0
                    Me.RFCEmisorGridColumn.Group()

                Case CLS_FacturasCancelacion_Info.eTipoCancelacion.PorResponderAlProveedor

                    Me.FacturasGridView.ViewCaption = "Cancelaciones pendientes por responder a los proveedores"
                    Me.RFCReceptorGridColumn.GroupIndex = 0
                    Me.RFCReceptorGridColumn.Group()
                    Me.VerAcuseXmlBarButtonItem.Visibility = BarItemVisibility.Never

            End Select
            Me.LabelControlConsulta.Text = "Última consulta: " & GetLastVerify()
            ' The response ribbon group appears for any nonzero TipoPendiente.
            Me.RespuestaRibbonPageGroup.Visible = Me.TipoPendiente <> 0

            ' The web-service path only logs into the SAT and does not start LoadPendientes here.
            If Me.IsWebServiceClient Then
                LOG("se loguea en el SAT")
                LoginSat()
            Else

                For Each projectConfig As CancelacionConfigProjectsConfig In CancelacionConfigInfo.ProjectsConfig

                    ' The connection is switched before Project is set, and Project is overwritten
                    ' on each pass, so after the loop it holds the last project's id.
                    ChangeConfig99Connection(projectConfig.ProjectId)
                    Me.Project = CStr(projectConfig.ProjectId)
                    If Me.TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.PorResponderAlProveedor Then
                        Dim c As New CLS_CancelacionCFDI
                        Me.InstanceCancelacionCFDI(c)
                        ' With no DataSource configured, the CLS_CancelacionCFDI instance
                        ' autocompletes on its own; otherwise the form's overload is given the
                        ' data source.
                        If String.IsNullOrEmpty(Me.CancelacionConfigInfo.GeneralConfig.DataSource) Then
                            c.AutoCompletarInformacionComprobantes()
                        Else
                            Me.AutoCompletarInformacionComprobantes(Me.CancelacionConfigInfo.GeneralConfig.DataSource)
                        End If
                    End If
                Next
                ' Runs once, after every project has been processed, so LoadPendientes sees the
                ' last project's connection and Project value.
                Callback.RunMethod(New Threading.Thread(Sub()
                                                            Me.LoadPendientes(True)
                                                        End Sub))
            End If
            ' The layout is stored per form name and TipoPendiente as a number string; any error
            ' is swallowed so a missing or bad saved layout cannot abort the load.
            Try
                Dim gridSvc As New MINETRA.WinForms.Common.Classes.CLS_xtraGridControl
                gridSvc.RestoreDevexpressLayout(Me.Name,
                                                CStr(Me.TipoPendiente),
                                                Me.FacturasGridView)
            Catch
            End Try
        Catch ex As Exception
            ' Automatic runs record the error through BitProcessAutomatic and close without a
            ' dialog; web-service clients close the form but still get the message box.
            If ProcessAuto Then
                BitProcessAutomatic(ex.Message)
                Me.Close()


            Else
                If IsWebServiceClient Then
                    Me.Close()
                End If
                MessageBox.Show(String.Format("CancelacionFacturasForm_Load: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            End If

        Finally
            Me.Cursor = Cursors.Default
            Me.bEnableEvents = True
            ' One-shot auto-consult: the flag is reset first, grouping is cleared so SelectAll
            ' reaches every row, then the consult button is clicked. Because it sits in Finally,
            ' it also runs after a failed load.
            If ExecuteClic Then
                ExecuteClic = False
                Me.FacturasGridView.ClearGrouping()
                Me.FacturasGridView.SelectAll()
                ConsultarPendientesBarButtonItem.PerformClick()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The RFC column is the issuer for client-response mode and the receiver otherwise. Progress
    ''' is (row+1)/count, so 4 rows report 25, 50, 75 and 100.
    ''' </summary>
    Public Sub GetUUIDLoanded(dtFacturas As DataTable)
        Try
            Callback.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "SHOWLOADING"})
            If dtFacturas IsNot Nothing AndAlso dtFacturas.Rows.Count > 0 Then
                Dim cont As Integer = 0
                For Each factura As DataRow In dtFacturas.Rows

                    Callback.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "PROGRESS", .MssgGral = "Espere un momento", .MssgDet = String.Format("Obteniendo UUID de documentos {0} de {1}", cont + 1, dtFacturas.Rows.Count), .IntValue = CInt(100 * (cont + 1) / Math.Max(1, dtFacturas.Rows.Count))})

                    Dim rfc As String = factura(If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.PorRespuesestaDelCliente,
                                                    "RFCEmisor".ToUpper,
                                                    "RFCReceptor".ToUpper)).ToString()
                    ' This is read before the null check; DBNull.ToString yields an empty string,
                    ' so the line does not throw on null UUIDs.
                    Dim UUID As String = factura.Item("UUID".ToUpper()).ToString
                    ' Rows with a null or blank UUID are skipped but still counted in the
                    ' progress.
                    If Not IsDBNull(factura.Item("UUID".ToUpper())) AndAlso Not String.IsNullOrWhiteSpace(CStr(factura.Item("UUID".ToUpper()))) Then
                        If LoadedUUIDsDictionary.ContainsKey(rfc) Then
                            LoadedUUIDsDictionary(rfc).Add(UUID)
                        Else
                            LoadedUUIDsDictionary.Add(rfc, New List(Of String) From {UUID})
                        End If

                    End If
                    cont += 1
                Next
            End If
            ' Reached only when no exception occurred, so a failure leaves isLoadEvent True.
            isLoadEvent = False
        Catch ex As Exception
            ' Errors are reported as an ERROR step labelled LoadPendientes, and the Finally block
            ' always sends HIDELOADING to match the SHOWLOADING sent at the start.
            Callback.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .StrValue = String.Format("LoadPendientes: {0}", ex.Message)})
        Finally
            Callback.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "HIDELOADING"})
        End Try
    End Sub

    Public WithEvents SatBrowserHide As System.Windows.Forms.WebBrowser

#Region "Captura de Firma"
    Public exitprocess As Boolean = False

    Private CancelacionBAL As CLS_CancelacionCFDI = New CLS_CancelacionCFDI
#End Region

#Region "AutoUrl"
    ''' <summary>
    ''' Both folders are resolved under the application's base directory when the form is
    ''' constructed.
    ''' </summary>
    Private path As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LogWSC")
    Private BitProcessAuto As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LOGSAT")
#End Region

#Region "Operaciones automaticas"
    ''' <summary>
    ''' The wait form is bound to this form instance.
    ''' </summary>
    Private splash As New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(MINETRA.WinForms.WaitForm1), True, False)
    Public generarlog As Boolean = True

#End Region

#Region "varible para saber si se invoca el evento load o el de showwn"
    ''' <summary>
    ''' Starts True and is set False only when GetUUIDLoanded finishes without an error.
    ''' </summary>
    Private isLoadEvent As Boolean = True
#End Region

#Region "   MODIFICADOS 2013-04-01"

    Private m_SerieBAL As New CLS_SerieBAL

    ''' <summary>
    ''' Captured from the global project code when the form is constructed, so later config changes
    ''' do not update it.
    ''' </summary>
    Private ProjectId As String = PROCNASA.[GLOBAL].CONFIG.ProjectCode


#End Region

#Region "AutoDescarga Multi-Projects"
    Public Property ProjectandUUIDs As Dictionary(Of String, String) = New Dictionary(Of String, String)
    Public Property Project As String

    ''' <summary>
    ''' IsWebServiceClient chooses the load path, ProcessAuto chooses silent error handling on load,
    ''' and ExecuteClic requests the automatic consult at the end of load.
    ''' </summary>
    Public Property IsWebServiceClient As Boolean
    Public Property ProcessAuto As Boolean
    Public Property ExecuteClic As Boolean

    Public Property isFacturak As Boolean


#End Region

End Class
