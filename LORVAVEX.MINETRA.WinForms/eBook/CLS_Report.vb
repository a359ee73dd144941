Imports CrystalDecisions.CrystalReports.Engine
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer

Namespace eBook

    ''' <summary>
    ''' Runs an eBook report: its .rpt file is found by report id in the RPT folder beside the
    ''' program, its answers fill the report's questions in order, and it opens in the report
    ''' viewer xEBR110014.
    ''' </summary>
    Public Class CLS_Report

        Public connectionString As String = String.Empty

        Public Sub PerformReport(ByVal ReportId As Integer, ByVal Answers As ArrayList, ByVal SessionId As Integer)
            Dim ReportBAL As New CLS_ReportBAL
            Dim RPTFilePath As String = ReportBAL.GetRPTFilePath(IO.Path.Combine(Application.StartupPath, "RPT"), ReportId)
            Using Viewer As New Forms.xEBR110014
                Viewer.SessionId = SessionId
                Viewer.Reportinfo = ReportBAL.GetReport(ReportId)
                Viewer.ReportAnswers = Answers
                Viewer.RPTFilePath = RPTFilePath
                Viewer.ConnectionString = Me.connectionString
                Viewer.ShowDialog()
            End Using
        End Sub

        ''' <summary>
        ''' Loads the report file and sets its parameters by name. The connection string is the
        ''' one the report reads its data through.
        ''' </summary>
        Public Shared Function LoadRPT(ByVal RPTFilePath As String, ByVal Parameters As Hashtable, Optional ByVal ConnectionString As String = "") As ReportDocument
            Dim Report As New ReportDocument
            Report.Load(RPTFilePath)
            If Parameters IsNot Nothing Then
                For Each Entry As DictionaryEntry In Parameters
                    Report.SetParameterValue(Convert.ToString(Entry.Key), Entry.Value)
                Next
            End If
            Return Report
        End Function
    End Class
End Namespace
