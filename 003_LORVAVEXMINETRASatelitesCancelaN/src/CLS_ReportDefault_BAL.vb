' Registers three cancellation dashboard reports through CLS_ReportDefault_DAL.GetOrCreateReport
' and returns the integer the DAL gives back for each. Each report is passed a key constant, a
' command text, the filter questions shown to the user and a description. The master report takes
' its SQL from resources and asks five required filters. The in-process and history reports are
' EXEC wrappers around the stored procedure usp_RPT_REPORT_CN_CANCELACIONES_MASTER. They fix some
' of its arguments and prompt only for the rest.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Public Class CLS_ReportDefault_BAL
    ''' <summary>
    ''' One DAL instance is shared by all three GetOrCreate methods of this object.
    ''' </summary>
    Dim ReportDAL As New DataLayer.CLS_ReportDefault_DAL
    ''' <summary>
    ''' These constants are the report keys handed to the DAL. The master key also forms the stored
    ''' procedure name used by the other two reports.
    ''' </summary>
    Public Const ReportCancelacionesMaster = "REPORT_CN_CANCELACIONES_MASTER"
    Public Const ReportCancelacionesEnProceso = "REPORT_CN_CANCELACIONES_ENPROCESO_MASK"
    Public Const ReportCancelacionesHistorico = "REPORT_CN_CANCELACIONES_HISTORICO_MASK"
    Public Function GetOrCreateReportCancelacionesMaster() As Integer
        Dim CmdText = My.Resources.Get_Report_For_Dashboard_Cancelaciones_Master
        ' Every question is mandatory with an empty default. Each FilterName matches a parameter
        ' of the resource SQL in the order the wrappers pass them: type, start date, end date,
        ' in-process flag, module.
        Dim Questions = New List(Of CLS_ReportQuestionInfo) From
         {
             New CLS_ReportQuestionInfo With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Tipo de Cancelacion: ", .FilterName = "@TIPO_DE_CANCELACION", .FieldType = "TEXTO", .CompareOperator = "Igual a"},
             New CLS_ReportQuestionInfo With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Fecha Inicial: ", .FilterName = "@FECHA_INICIAL", .FieldType = "FECHA", .CompareOperator = "Igual a"},
             New CLS_ReportQuestionInfo With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Fecha Final: ", .FilterName = "@FECHA_FINAL", .FieldType = "FECHA", .CompareOperator = "Igual a"},
             New CLS_ReportQuestionInfo With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Solo En Proceso: ", .FilterName = "@SOLO_EN_PROCESO", .FieldType = "TEXTO", .CompareOperator = "Igual a", .HelpId = New CLS_HELP().GetHelpId("AYUDA-SioNo")},
             New CLS_ReportQuestionInfo With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Modulo: ", .FilterName = "@MODULO", .FieldType = "TEXTO", .CompareOperator = "Igual a"}
         }
        Return ReportDAL.GetOrCreateReport(ReportCancelacionesMaster, CmdText, Questions, "Reporte para el dashboard de cancelaciones EnProceso e Historico")
    End Function
    Public Function GetOrCreateReportCancelacionesEnProceso() As Integer
        ' Expands to "EXEC usp_RPT_REPORT_CN_CANCELACIONES_MASTER @TIPO_DE_CANCELACION,
        ' '01/01/1999', '01/01/1999', 'SI', 'AUDITANET'". Only the cancellation type is prompted,
        ' and the dates, flag and module stay fixed.
        Dim CmdText = "EXEC " & "usp_RPT_" & ReportCancelacionesMaster & " @TIPO_DE_CANCELACION, '01/01/1999', '01/01/1999', 'SI', 'AUDITANET'"
        Dim Questions = New List(Of CLS_ReportQuestionInfo) From
         {
             New CLS_ReportQuestionInfo With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Tipo de Cancelacion: ", .FilterName = "@TIPO_DE_CANCELACION", .FieldType = "TEXTO", .CompareOperator = "Igual a"}
         }
        Return ReportDAL.GetOrCreateReport(ReportCancelacionesEnProceso, CmdText, Questions, "Reporte para el dashboard de CancelacionesEnProceso")
    End Function

    Public Function GetOrCreateReportCancelacionesHistorico() As Integer
        ' Uses the same procedure with the in-process flag set to 'NO' and the module fixed. The
        ' user still supplies the type and the date range, so this report needs three questions
        ' instead of one.
        Dim CmdText = "EXEC " & "usp_RPT_" & ReportCancelacionesMaster & " @TIPO_DE_CANCELACION, @FECHA_INICIAL, @FECHA_FINAL, 'NO', 'AUDITANET'"
        Dim Questions = New List(Of CLS_ReportQuestionInfo) From
         {
             New CLS_ReportQuestionInfo With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Tipo de Cancelacion: ", .FilterName = "@TIPO_DE_CANCELACION", .FieldType = "TEXTO", .CompareOperator = "Igual a"},
             New CLS_ReportQuestionInfo With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Fecha Inicial: ", .FilterName = "@FECHA_INICIAL", .FieldType = "FECHA", .CompareOperator = "Igual a"},
             New CLS_ReportQuestionInfo With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Fecha Final: ", .FilterName = "@FECHA_FINAL", .FieldType = "FECHA", .CompareOperator = "Igual a"}
         }
        Return ReportDAL.GetOrCreateReport(ReportCancelacionesHistorico, CmdText, Questions, "Reporte para el dashboard de CancelacionesHistorico")
    End Function

End Class
