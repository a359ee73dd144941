' Registers a report by name, creating or updating its record, and places a version read from a
' comment in its SQL text in the description. The shorter overload passes no report questions.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace DataLayer
Public Class CLS_ReportDefault_DAL
    Public Const PrefixForReport As String = "usp_RPT_"
    Public Function GetOrCreateReport(reportName As String,
                                   reportData As String,
                                   Optional reportDescription As String = "") As Integer

        Return GetOrCreateReport(reportName, reportData, Nothing, reportDescription)
    End Function

    ''' <summary>
    ''' Returns the existing Id, or the save's result for a new record, or 0; the record is saved
    ''' only when ActualizarPorChk is set.
    ''' </summary>
    Public Function GetOrCreateReport(reportName As String,
                                   reportData As String,
                                   reportQuestions As List(Of CLS_ReportQuestionInfo),
                                   Optional reportDescription As String = "") As Integer
        Try
            Dim rslt As Integer = 0

            Dim ReportBAL As New CLS_ReportBAL
            Dim RptInfo = ReportBAL.GetReport(reportName)
            If RptInfo Is Nothing OrElse RptInfo.Id <= 0 Then RptInfo = New CLS_ReportInfo
            RptInfo.Name = reportName
            RptInfo.Description = $"({GetQueryVersion(reportData)}) {reportDescription}".Trim
            RptInfo.ReportType = CLS_ReportInfo.eReportType.eListado
            RptInfo.SQLStatement = reportData
            ' The stored procedure name is the prefix plus the report name, so Sales becomes
            ' usp_RPT_Sales.
            RptInfo.StoredProcedure = PrefixForReport & reportName

            If RptInfo.ActualizarPorChk Then
                rslt = ReportBAL.Save(RptInfo, reportQuestions)
            End If
            If RptInfo.Id > 0 Then rslt = RptInfo.Id

            Return rslt
        Catch ex As Exception
            Throw New Exception($"Error en {ex.TargetSite.Module}/{ex.TargetSite.Name}: {ex.Message}")
        End Try
    End Function
    ''' <summary>
    ''' Looks for a line starting like --VERSION: !v2.1.0; the text after the last ! is the version,
    ''' and without a match v1.0.0 is returned.
    ''' </summary>
    Public Function GetQueryVersion(query As String) As String
        Dim rslt = Text.RegularExpressions.Regex.Match(query, "^--\w*:*\s{0,}![vV]\d{1,}.\d{1,}.\d{1,}\b", Text.RegularExpressions.RegexOptions.Multiline _
                                ).Value.Split("!").Last
        Return If(Not String.IsNullOrEmpty(rslt), rslt, "v1.0.0")
    End Function
End Class
End Namespace
