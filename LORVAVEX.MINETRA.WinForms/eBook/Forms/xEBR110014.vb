Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace eBook.Forms

    ''' <summary>
    ''' Report viewer: loads the report file, fills its parameters in order with the answers, gives
    ''' it the rows of the report's stored procedure run with the same answers (one per question, in
    ''' the questions' order), shows the report's content and exports it to PDF.
    ''' </summary>
    Public Class xEBR110014
        Inherits DevExpress.XtraEditors.XtraForm

        ''' <summary>
        ''' OnLoad reads these properties, so the caller sets them before showing the form.
        ''' </summary>
        Public Property SessionId As Integer
        Public Property UrlDocumentation As String = String.Empty
        Public Property Reportinfo As CLS_ReportInfo
        Public Property ReportAnswers As ArrayList
        Public Property RPTFilePath As String = String.Empty
        Public Property ConnectionString As String = String.Empty

        ''' <summary>
        ''' Set in OnLoad and closed in OnFormClosed. It stays Nothing when loading the file fails.
        ''' </summary>
        Private Report As ReportDocument
        Private ReadOnly tlbTools As New ToolStrip With {.Dock = DockStyle.Top}
        Private WithEvents tsbExportPDF As New ToolStripButton("Exportar PDF")
        Private ReadOnly txtReport As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .WordWrap = False, .Font = New Font(FontFamily.GenericMonospace, 9.0!)}

        Public Sub New()
            MyBase.New()
            Me.Name = "xEBR110014"
            Me.Text = "Reporte"
            Me.ClientSize = New Size(800, 560)
            Me.StartPosition = FormStartPosition.CenterScreen
            Me.tlbTools.Items.Add(Me.tsbExportPDF)
            Me.Controls.Add(Me.txtReport)
            Me.Controls.Add(Me.tlbTools)
        End Sub

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            ' Without a report name, the title keeps "Reporte".
            If Me.Reportinfo IsNot Nothing AndAlso Not String.IsNullOrEmpty(Me.Reportinfo.Name) Then Me.Text = Me.Reportinfo.Name
            Try
                Me.Report = eBook.CLS_Report.LoadRPT(Me.RPTFilePath, Nothing, Me.ConnectionString)
                If Me.ReportAnswers IsNot Nothing Then
                    ' Answers go to parameters by position: answer 0 to the report's first
                    ' parameter, and so on. A failure here ends in the Catch below.
                    For Index As Integer = 0 To Me.ReportAnswers.Count - 1
                        Me.Report.SetParameterValue(Index, Me.ReportAnswers(Index))
                    Next
                End If
                ' Only a report with a stored procedure is given data here.
                If Me.Reportinfo IsNot Nothing AndAlso Not String.IsNullOrEmpty(Me.Reportinfo.StoredProcedure) Then
                    Me.Report.SetDataSource(ReportData())
                End If
                ' The report's content is shown as plain text by exporting it to a temp file,
                ' reading that file back and deleting it.
                Dim TextFile As String = IO.Path.GetTempFileName()
                Me.Report.ExportToDisk(ExportFormatType.Text, TextFile)
                Me.txtReport.Text = IO.File.ReadAllText(TextFile)
                IO.File.Delete(TextFile)
            Catch ex As Exception
                ' Any load failure shows its message in place of the content and disables PDF
                ' export, since the report may be missing or only partly set up.
                Me.txtReport.Text = String.Format("No fue posible cargar el reporte {0}: {1}", Me.RPTFilePath, ex.Message)
                Me.tsbExportPDF.Enabled = False
            End Try
        End Sub

        Private Function ReportData() As DataTable
            ' An empty ConnectionString falls back to the system database.
            Dim Cs As String = If(String.IsNullOrEmpty(Me.ConnectionString), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, Me.ConnectionString)
            Dim Questions As New DataTable
            ' The report's questions (Tipo 'R', IdPadre = report id) are read in their Orden
            ' order, which must match the order of ReportAnswers.
            Using Conn As New SqlConnection(Cs), Cmd As New SqlCommand("SELECT FilterName FROM dbPreguntas WHERE Tipo = 'R' AND IdPadre = @Id ORDER BY Orden", Conn)
                Cmd.Parameters.AddWithValue("@Id", Me.Reportinfo.Id)
                Using Adapter As New SqlDataAdapter(Cmd)
                    Adapter.Fill(Questions)
                End Using
            End Using
            Dim Parameters As New Hashtable
            For Index As Integer = 0 To Questions.Rows.Count - 1
                ' A question with no answer gets DBNull. With 3 questions and 2 answers, the third
                ' parameter is DBNull.
                Dim Answer As Object = If(Me.ReportAnswers IsNot Nothing AndAlso Index < Me.ReportAnswers.Count, Me.ReportAnswers(Index), DBNull.Value)
                ' Spaces and any leading @ are stripped before one @ is added, so "Fecha", "
                ' @Fecha" and "@Fecha " all become "@Fecha".
                Parameters("@" & CStr(Questions.Rows(Index)("FilterName")).Trim().TrimStart("@"c)) = Answer
            Next
            ' Reportinfo is not Nothing here, because ReportData is only called after the check in
            ' OnLoad.
            Dim Data As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.GetTableFromStoredProcedure(Me.Reportinfo.StoredProcedure, Parameters, Cs)
            ' The table takes the report's name.
            Data.TableName = Me.Reportinfo.Name
            Return Data
        End Function

        Private Sub tsbExportPDF_Click(sender As Object, e As EventArgs) Handles tsbExportPDF.Click
            ' The suggested name follows the report file: "Ventas.rpt" suggests "Ventas.pdf".
            Using Dialog As New SaveFileDialog With {.Filter = "PDF (*.pdf)|*.pdf", .FileName = IO.Path.GetFileNameWithoutExtension(Me.RPTFilePath) & ".pdf"}
                If Dialog.ShowDialog(Me) = DialogResult.OK Then
                    ' This button is disabled when loading failed, so Report is set whenever it
                    ' can be clicked.
                    Me.Report.ExportToDisk(ExportFormatType.PortableDocFormat, Dialog.FileName)
                    LORVAVEX.PROCNASA.BusinessLayer.CLS_Excel.OpenExcelFile(Dialog.FileName)
                End If
            End Using
        End Sub

        Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
            ' Closing releases the loaded report. The check covers a load that failed before
            ' Report was set.
            If Me.Report IsNot Nothing Then Me.Report.Close()
            MyBase.OnFormClosed(e)
        End Sub
    End Class
End Namespace
