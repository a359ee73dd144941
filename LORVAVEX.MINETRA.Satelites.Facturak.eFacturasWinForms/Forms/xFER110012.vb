''' <summary>
''' Crystal preview of one CFDI (002 CLS_FacturaPreview.ShowPreviewReport): loads the RPT at RPTPath
''' with ReportSource as its data and shows that data. Written for 002.
''' </summary>
Public Class xFER110012
    Inherits DevExpress.XtraEditors.XtraForm

    Public Property ReportSource As DataSet
    Public Property ComprobanteInfo As CLS_ComprobanteInfo
    Public Property RPTPath As String
    Public Property IdPAG As Integer
    Public ReadOnly Report As New CrystalDecisions.CrystalReports.Engine.ReportDocument
    Public ReadOnly Grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False}

    Public Sub New()
        Me.Name = "xFER110012"
        Me.Text = "Vista previa"
        Me.Controls.Add(Grid)
    End Sub

    Private Sub xFER110012_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Report.Load(RPTPath)
            Report.SetDataSource(ReportSource)
            If ComprobanteInfo IsNot Nothing Then Report.SetParameterValue("IdPAG", IdPAG)
            If ReportSource IsNot Nothing AndAlso ReportSource.Tables.Count > 0 Then Grid.DataSource = ReportSource.Tables(0)
        Catch ex As Exception
            MessageBox.Show("xFER110012: " & ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
End Class

''' <summary>The built-in invoice layout (used when neither a print rule nor the operation type gives one).</summary>
Public Class XtraReportFactura
    Inherits DevExpress.XtraReports.UI.XtraReport
End Class

''' <summary>Invoice functions handed to Facturak's CLS_CancelacionCFDI (held as InvoiceFunctions; no member is called).</summary>
Public Class CLS_Invoices
End Class

''' <summary>Guardata link handed to Facturak's CLS_CancelacionCFDI (held as Interface2Guardata; no member is called).</summary>
Public Class CLS_Interface2Guardata
End Class
