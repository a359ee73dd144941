' Builds or reuses the default CancelaNET dashboards for pending and historical cancellations,
' with one dashboard for each cancellation type (client or supplier). Each public dashboard method
' maps the type to a fixed dashboard key and title, then assembles the filter prompts and
' parameter pairs. It hands these, with an embedded resource, to the shared data-layer object,
' which returns the dashboard id. That id then goes to the four button builders at positions 0 to
' 3, and each builder registers a button that launches CancelaNET.exe on a UUID column of the
' selected row.
Imports System.Windows.Forms
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.DataLayer

Namespace BusinessLayer
Public Class CLS_DashboardDefault_BAL
    ''' <summary>
    ''' These keys are passed to the data layer to identify each of the four default dashboards. The
    ''' in-process pair serves GetOrCreateDashboardCancelacionesEnProceso and the historical pair
    ''' serves GetOrCreateDashboardCancelacionesHistorico, split by client or supplier.
    ''' </summary>
    Public Const DashboardCancelacionesEnProcesoProveedor As String = "Dashboard_CN_EnProceso_Respuesta_a_Proveedor"
    Public Const DashboardCancelacionesEnProcesoCliente As String = "Dashboard_CN_EnProceso_Respuesta_de_Cliente"
    Public Const DashboardCancelacionesHistoricoProveedor As String = "Dashboard_CN_Historico_a_Proveedor"
    Public Const DashboardCancelacionesHistoricoCliente As String = "Dashboard_CN_Historico_de_Cliente"

    ''' <summary>
    ''' This executable name goes into every button's ExeFullPath and carries no directory.
    ''' </summary>
    Private ReadOnly CancelaNet As String = "CancelaNET.exe"
    ''' <summary>
    ''' One data-layer instance per business object, shared by the dashboard methods and the button
    ''' methods.
    ''' </summary>
    Private DashboardDAL As CLS_DashboardDefault_DAL = New CLS_DashboardDefault_DAL()

    ''' <summary>
    ''' Returns the id of the in-process dashboard for the given type after attaching its four
    ''' viewer buttons. Only Cliente and Proveedor are mapped below; any other value leaves titleCN
    ''' as Nothing, and the ToUpper call on the parameters line then raises a
    ''' NullReferenceException.
    ''' </summary>
    Public Function GetOrCreateDashboardCancelacionesEnProceso(tipoCancelacion As Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion) As Integer
        Dim tipoCan As String = Nothing
        Dim titleCN As String = Nothing
        Dim iddashboard As Integer = 0
        Select Case tipoCancelacion
            Case Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.Cliente
                tipoCan = DashboardCancelacionesEnProcesoCliente
                titleCN = "Cancelaciones Pendientes de Clientes"
                Exit Select

            Case Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.Proveedor
                tipoCan = DashboardCancelacionesEnProcesoProveedor
                titleCN = "Cancelaciones Pendientes de Proveedores"
                Exit Select
        End Select

        ' A single mandatory filter defaults @TIPO_DE_CANCELACION to the enum name (Cliente or
        ' Proveedor) and is marked read-only, so the prompt shows the type this dashboard was
        ' built for.
        Dim filters = New List(Of CLS_DashboardQuestionInfo)() From {
            New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_DashboardQuestionInfo() With {
                .Obligatorio = True,
                .DefaultValue = tipoCancelacion.ToString(),
                .FilterPrompt = "Tipo de Cancelación",
                .FilterName = "@TIPO_DE_CANCELACION",
                .FieldType = "TEXTO",
                .CompareOperator = "Igual a",
                .SoloLectura = True
            }
        }

        ' Two key/value pairs handed to the data layer with the resource. The second carries the
        ' upper-cased title; for example, Cliente gives "CANCELACIONES PENDIENTES DE CLIENTES".
        Dim parameters As Dictionary(Of String, String) = New Dictionary(Of String, String) From {{"RPT_CN_CANCELACIONES_EN_PROCESO", "REPORT_CN_CANCELACIONES_ENPROCESO_MASK"}, {"CANCELACIONES EN PROCESO", titleCN.ToUpper()}}
        Dim description As String = $"Dashboard de cancelaciones EnProceso & tipo de cancelación {tipoCancelacion.ToString()}"
        ' tipoCan is the dashboard key, so Cliente and Proveedor each get their own dashboard even
        ' though they share the same resource.
        iddashboard = DashboardDAL.GetOrCreateDefaultDashboard(tipoCan, My.Resources.Dashboard_CN_Cancelaciones_EnProceso, filters, description, parameters)
        ' Positions 0 to 3 become each button's Order, which fixes the sequence as XML, PDF,
        ' replacement XML, replacement PDF. The ids these calls return are not used.
        GetOrCreateProcessVerXML(iddashboard, 0)
        GetOrCreateProcessVerPDF(iddashboard, 1)
        GetOrCreateProcessVerXMLReemplazo(iddashboard, 2)
        GetOrCreateProcessVerPDFReemplazo(iddashboard, 3)
        Return iddashboard
    End Function

    ''' <summary>
    ''' Same flow as the in-process method, but with the historical keys, resource and titles, plus
    ''' a required date range. The same precondition applies: only Cliente and Proveedor set
    ''' titleCN.
    ''' </summary>
    Public Function GetOrCreateDashboardCancelacionesHistorico(tipoCancelacion As Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion) As Integer
        Dim tipoCan As String = Nothing
        Dim titleCN As String = Nothing
        Dim iddashboard As Integer = 0
        Select Case tipoCancelacion
            Case Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.Cliente
                tipoCan = DashboardCancelacionesHistoricoCliente
                titleCN = "Cancelaciones Históricas de Clientes"
                Exit Select

            Case Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.Proveedor
                tipoCan = DashboardCancelacionesHistoricoProveedor
                titleCN = "Cancelaciones Históricas de Proveedores"
                Exit Select
        End Select

        ' Besides the read-only type filter, the two FECHA filters are mandatory and editable with
        ' empty defaults, so the user supplies @FECHA_INICIAL and @FECHA_FINAL for the
        ' emission-date range.
        Dim filters = New List(Of CLS_DashboardQuestionInfo)() From {
            New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_DashboardQuestionInfo() With {
                .Obligatorio = True,
                .DefaultValue = tipoCancelacion.ToString(),
                .FilterPrompt = "Tipo de Cancelación",
                .FilterName = "@TIPO_DE_CANCELACION",
                .FieldType = "TEXTO",
                .CompareOperator = "Igual a",
                .SoloLectura = True
            },
            New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_DashboardQuestionInfo() With {
                .Obligatorio = True,
                .DefaultValue = "",
                .FilterPrompt = "Fecha Inicial (Emisión)",
                .FilterName = "@FECHA_INICIAL",
                .FieldType = "FECHA",
                .CompareOperator = "Igual a",
                .SoloLectura = False
            },
            New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_DashboardQuestionInfo() With {
                .Obligatorio = True,
                .DefaultValue = "",
                .FilterPrompt = "Fecha Final (Emisión)",
                .FilterName = "@FECHA_FINAL",
                .FieldType = "FECHA",
                .CompareOperator = "Igual a",
                .SoloLectura = False
            }
        }

        Dim parameters As Dictionary(Of String, String) = New Dictionary(Of String, String) From {{"RPT_CN_CANCELACIONES_HISTORICO", "REPORT_CN_CANCELACIONES_HISTORICO_MASK"}, {"CANCELACIONES HISTÓRICAS", titleCN.ToUpper()}}
        Dim description As String = $"Dashboard de cancelaciones Histórico & tipo de cancelación {tipoCancelacion.ToString()}"
        iddashboard = DashboardDAL.GetOrCreateDefaultDashboard(tipoCan, My.Resources.Dashboard_CN_Cancelaciones_Historico, filters, description, parameters)
        GetOrCreateProcessVerXML(iddashboard, 0)
        GetOrCreateProcessVerPDF(iddashboard, 1)
        GetOrCreateProcessVerXMLReemplazo(iddashboard, 2)
        GetOrCreateProcessVerPDFReemplazo(iddashboard, 3)
        Return iddashboard
    End Function

    ''' <summary>
    ''' Builds the Ver XML button for the given dashboard, registers it under the "VERXML" key and
    ''' returns whatever id the data layer reports. Per its Description, the user selects a row, and
    ''' the &amp;UUID token in ExeParameters names the UUID column passed to CancelaNET.exe with the
    ''' VERXMLDASH command.
    ''' </summary>
    Public Function GetOrCreateProcessVerXML(dashboardId As Integer, position As Integer) As Integer
        Dim process As New CLS_ButtonInfo() With
        {
        .IdConfiguracion = dashboardId,
        .Code = "VERXMLDASH",
        .Prompt = "Ver XML",
        .Description = "Selecciona una fila de la tabla con la columna UUID para abrir el visor de XML",
        .ProcessType = CLS_ButtonInfo.eType.Ejecutable,
        .ExeFullPath = CancelaNet,
        .ExeParameters = "VERXMLDASH &UUID Auditanet",
        .Order = CShort(position)}
        Return DashboardDAL.GetOrCreateProcessIntoDashboard("VERXML", process)
    End Function

    ''' <summary>
    ''' PDF counterpart of GetOrCreateProcessVerXML, with the same shape but the VERPDFDASH command
    ''' and the "VERPDF" key.
    ''' </summary>
    Public Function GetOrCreateProcessVerPDF(dashboardId As Integer, position As Integer) As Integer
        Dim process As New CLS_ButtonInfo() With
        {
        .IdConfiguracion = dashboardId,
        .Code = "VERPDFDASH",
        .Prompt = "Ver PDF",
        .Description = "Selecciona una fila de la tabla con la columna UUID para abrir el visor de PDF",
        .ProcessType = CLS_ButtonInfo.eType.Ejecutable,
        .ExeFullPath = CancelaNet,
        .ExeParameters = "VERPDFDASH &UUID Auditanet",
        .Order = CShort(position)}
        Return DashboardDAL.GetOrCreateProcessIntoDashboard("VERPDF", process)
    End Function

    ''' <summary>
    ''' Runs the same VERXMLDASH command as the plain XML button but reads the _UUID_REL_FIX column,
    ''' which the Description calls the replacement UUID. It registers under the same "VERXML" key
    ''' with its own Order.
    ''' </summary>
    Public Function GetOrCreateProcessVerXMLReemplazo(dashboardId As Integer, position As Integer) As Integer
        Dim process As New CLS_ButtonInfo() With
        {
        .IdConfiguracion = dashboardId,
        .Code = "VERXMLPREMPDASH",
        .Prompt = "Ver XML Reemplazo",
        .Description = "Selecciona una fila de la tabla con la columna UUID REEMPLAZO para abrir el visor de XML",
        .ProcessType = CLS_ButtonInfo.eType.Ejecutable,
        .ExeFullPath = CancelaNet,
        .ExeParameters = "VERXMLDASH &_UUID_REL_FIX Auditanet",
        .Order = CShort(position)}
        Return DashboardDAL.GetOrCreateProcessIntoDashboard("VERXML", process)
    End Function

    ''' <summary>
    ''' Runs VERPDFDASH against the _UUID_REL_FIX column and registers under the "VERPDF" key
    ''' alongside the plain PDF button, told apart from it by its Order and Prompt.
    ''' </summary>
    Public Function GetOrCreateProcessVerPDFReemplazo(dashboardId As Integer, position As Integer) As Integer
        Dim process As New CLS_ButtonInfo() With
        {
        .IdConfiguracion = dashboardId,
        .Code = "VERXMLPREMPDASH",
        .Prompt = "Ver PDF Reemplazo",
        .Description = "Selecciona una fila de la tabla con la columna UUID REEMPLAZO para abrir el visor de PDF",
        .ProcessType = CLS_ButtonInfo.eType.Ejecutable,
        .ExeFullPath = CancelaNet,
        .ExeParameters = "VERPDFDASH &_UUID_REL_FIX Auditanet",
        .Order = CShort(position)}
        Return DashboardDAL.GetOrCreateProcessIntoDashboard("VERPDF", process)
    End Function

End Class
End Namespace
