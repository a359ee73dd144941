' Registers three cancellation dashboard reports through the report DAL, passing each one's name,
' SQL text, filter questions and description, and returns the DAL's integer result. The master
' report takes its SQL from a resource and asks five mandatory questions. The in-process and
' history reports execute the procedure named "usp_RPT_" plus the master report's name. They fill
' its five arguments in the same order as the master's questions, partly from their own questions
' and partly with literals.
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.DataLayer

Namespace BusinessLayer

    Public Class CLS_ReportDefault_BAL

        ''' <summary>
        ''' Doubles as the suffix of the procedure name that the in-process and history queries
        ''' execute.
        ''' </summary>
        Public Const ReportCancelacionesMaster As String = "REPORT_CN_CANCELACIONES_MASTER"
        Public Const ReportCancelacionesEnProceso As String = "REPORT_CN_CANCELACIONES_ENPROCESO_MASK"
        Public Const ReportCancelacionesHistorico As String = "REPORT_CN_CANCELACIONES_HISTORICO_MASK"

        ''' <summary>
        ''' One DAL instance per BAL object, shared by all three methods.
        ''' </summary>
        Dim ReportDAL As New CLS_ReportDefault_DAL
        Public Function GetOrCreateReportCancelacionesMaster() As Integer
            Dim questions = New List(Of CLS_ReportQuestionInfo) _
            From {
                New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Tipo de Cancelacion: ", .FilterName = "@TIPO_DE_CANCELACION", .FieldType = "TEXTO", .CompareOperator = "Igual a"},
                New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Fecha Inicial: ", .FilterName = "@FECHA_INICIAL", .FieldType = "FECHA", .CompareOperator = "Igual a"},
                New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Fecha Final: ", .FilterName = "@FECHA_FINAL", .FieldType = "FECHA", .CompareOperator = "Igual a"},
                New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Solo En Proceso: ", .FilterName = "@SOLO_EN_PROCESO", .FieldType = "TEXTO", .CompareOperator = "Igual a", .HelpId = (New CLS_HELP).GetHelpId("AYUDA-SioNo")},
                New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Modulo: ", .FilterName = "@MODULO", .FieldType = "TEXTO", .CompareOperator = "Igual a"}
            }
            Return ReportDAL.GetOrCreateReport(ReportCancelacionesMaster, My.Resources.Get_Report_For_Dashboard_Cancelaciones_Master, questions, "Reporte para el dashboard de cancelaciones EnProceso e Historico")
        End Function

        Public Function GetOrCreateReportCancelacionesEnProceso() As Integer
            ' Formats to "EXEC usp_RPT_REPORT_CN_CANCELACIONES_MASTER @TIPO_DE_CANCELACION,
            ' '01/01/1999', '01/01/1999', 'SI', 'AUDITANET'". Both dates, the in-process flag and
            ' the module are literals, so only @TIPO_DE_CANCELACION needs a question.
            Dim sqlQuery As String = "EXEC {0}{1} @TIPO_DE_CANCELACION, '01/01/1999', '01/01/1999', 'SI', 'AUDITANET'"
            sqlQuery = String.Format(sqlQuery, "usp_RPT_", ReportCancelacionesMaster)
            Dim Questions = New List(Of CLS_ReportQuestionInfo) _
            From {
                New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Tipo de Cancelacion: ", .FilterName = "@TIPO_DE_CANCELACION", .FieldType = "TEXTO", .CompareOperator = "Igual a"}
            }
            Return ReportDAL.GetOrCreateReport(ReportCancelacionesEnProceso, sqlQuery, Questions, "Reporte para el dashboard de CancelacionesEnProceso")
        End Function

        Public Function GetOrCreateReportCancelacionesHistorico() As Integer
            ' Keeps the type and both dates as parameters, matching the three questions below. The
            ' in-process flag is fixed to 'NO', and the module uses the same literal as the
            ' in-process report.
            Dim sqlQuery As String = "EXEC {0}{1} @TIPO_DE_CANCELACION, @FECHA_INICIAL, @FECHA_FINAL, 'NO', 'AUDITANET'"
            sqlQuery = String.Format(sqlQuery, "usp_RPT_", ReportCancelacionesMaster)
            Dim Questions = New List(Of CLS_ReportQuestionInfo) _
            From {
                New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Tipo de Cancelacion: ", .FilterName = "@TIPO_DE_CANCELACION", .FieldType = "TEXTO", .CompareOperator = "Igual a"},
                New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Fecha Inicial: ", .FilterName = "@FECHA_INICIAL", .FieldType = "FECHA", .CompareOperator = "Igual a"},
                New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Fecha Final: ", .FilterName = "@FECHA_FINAL", .FieldType = "FECHA", .CompareOperator = "Igual a"}
            }
            ' Parameter names in the SQL must match the FilterName values, since those are the
            ' placeholders the questions fill.
            Return ReportDAL.GetOrCreateReport(ReportCancelacionesHistorico, sqlQuery, Questions, "Reporte para el dashboard de CancelacionesHistorico")
        End Function
    End Class
End Namespace
