' Printing of issued CFDIs as 002's CLS_FacturaPreview asks for it (written for 002).

''' <summary>Where the printing pieces put their work files (facturaPDF.xml, the published RPT, PDFs).</summary>
Public Class CLS_SystemConfigInfo
    Public Property ModuleName As String = String.Empty
    Public Property ApplicationDirectory As String = AppDomain.CurrentDomain.BaseDirectory
    ''' <summary>Ends with a directory separator, as the callers append file names directly.</summary>
    Public Property TempDirectory As String = IO.Path.Combine(IO.Path.GetTempPath(), "MINETRATEMP") & IO.Path.DirectorySeparatorChar
End Class

Public Module MOD_Printing
    Public gSystemConfig As New CLS_SystemConfigInfo
End Module

''' <summary>A print rule: which layout prints a CFDI. ReportType "Rpt" means a Crystal file, otherwise a DevExpress layout.</summary>
Public Class CLS_PrintTemplateInfo
    Public Property Id As Integer
    Public Property Name As String = String.Empty
    Public Property ReportType As String = String.Empty
    ''' <summary>The layout text (DevExpress) or the RPT file's bytes as Base64 (Crystal).</summary>
    Public Property Report As String = String.Empty
End Class

Public Class CLS_PrintTemplateBAL
    ''' <summary>
    ''' Writes the rule's Crystal layout into the temp directory and returns its file name there
    ''' (relative to gSystemConfig.TempDirectory).
    ''' </summary>
    Public Function LookForRPTPublished(PrintTemplateInfo As CLS_PrintTemplateInfo) As String
        Dim name As String = If(String.IsNullOrEmpty(PrintTemplateInfo.Name), "PrintTemplate" & PrintTemplateInfo.Id, PrintTemplateInfo.Name) & ".rpt"
        IO.Directory.CreateDirectory(gSystemConfig.TempDirectory)
        Dim bytes As Byte() = If(String.IsNullOrEmpty(PrintTemplateInfo.Report), New Byte() {}, Text.Encoding.UTF8.GetBytes(PrintTemplateInfo.Report))
        Try
            bytes = Convert.FromBase64String(PrintTemplateInfo.Report)
        Catch ex As FormatException
        End Try
        IO.File.WriteAllBytes(gSystemConfig.TempDirectory & name, bytes)
        Return name
    End Function
End Class

''' <summary>An operation not yet invoiced (its book document), enough to preview the invoice it will give.</summary>
Public Class CLS_OperacionInfo
    Public Property Id As Integer
    Public Property BookId As Integer
    Public Property OperationType As Integer
    Public Property FolioSeries As String = String.Empty
    Public Property FolioNumber As Integer
    Public Property ReceptorRfc As String = String.Empty
    Public Property ReceptorName As String = String.Empty
    Public Property Total As Double
    Public Property CFDXML As String = String.Empty
End Class

Public Class CLS_OperacionBAL
    ''' <summary>The invoice the operation would give (no UUID, no Id yet), for previews.</summary>
    Public Function GetFakeComprobante(OperacionInfo As CLS_OperacionInfo, SerieInfo As CLS_SerieInfo) As CLS_ComprobanteInfo
        Return New CLS_ComprobanteInfo With {
            .OperationId = OperacionInfo.Id, .OperationBookId = OperacionInfo.BookId, .OperationType = OperacionInfo.OperationType,
            .FolioSeries = If(SerieInfo IsNot Nothing, SerieInfo.Serie, OperacionInfo.FolioSeries), .FolioNumber = OperacionInfo.FolioNumber,
            .ReceptorRfc = OperacionInfo.ReceptorRfc, .ReceptorName = OperacionInfo.ReceptorName, .Total = OperacionInfo.Total,
            .CFDXML = OperacionInfo.CFDXML}
    End Function
End Class

Namespace BusinessLayer
    ''' <summary>Importation of received CFDIs into the project of a connection string (002 xFEC750010 creates it for Guardata's project).</summary>
    Public Class CLS_ImportationBAL
        Public Property ConnectionString As String
        Public Sub New(ConnectionString As String)
            Me.ConnectionString = ConnectionString
        End Sub
    End Class

    Partial Public Class CLS_ComprobanteBAL
        ''' <summary>The CFDI's XML from the book BookId names (this BAL's own book when 0), as GetXmlAcuseCancelado does.</summary>
        Public Function GetXml(UUID As String, BookId As Integer) As String
            If BookId > 0 Then
                Dim book As String = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Book With {.ConnectionString = ConnectionString}.GetBook(BookId)?.Name
                If Not String.IsNullOrEmpty(book) Then Return New DataLayer.CLS_ComprobanteDAL With {.ConnectionString = ConnectionString, .BookName = book}.GetValue(UUID, "CFDXML")
            End If
            Return GetXml(UUID)
        End Function

        ''' <summary>The print rule of the CFDI; Nothing when its operation type names no template (its own layout prints it).</summary>
        Public Function GetComprobantePrintRule(ComprobanteInfo As CLS_ComprobanteInfo) As CLS_PrintTemplateInfo
            Return Nothing
        End Function

        ''' <summary>The CFDI's XML as a DataSet (one table per element), the data source of both report kinds.</summary>
        Public Function GetReportDataSource(ComprobanteInfo As CLS_ComprobanteInfo, SerieInfo As CLS_SerieInfo) As DataSet
            Return GetComprobanteDataSource(ComprobanteInfo)
        End Function

        Public Function GetComprobanteDataSource(ComprobanteInfo As CLS_ComprobanteInfo) As DataSet
            Dim xml As String = If(String.IsNullOrEmpty(ComprobanteInfo.CFDXML), GetGenericXML(ComprobanteInfo), ComprobanteInfo.CFDXML)
            Dim ds As New DataSet
            If Not String.IsNullOrWhiteSpace(xml) Then
                Using reader As New IO.StringReader(xml)
                    ds.ReadXml(reader)
                End Using
            End If
            Return ds
        End Function

        ''' <summary>The CFDI's own Crystal layout (from its operation type) written to the temp directory; returns its file name there.</summary>
        Public Function LookForRPTPublished(ComprobanteInfo As CLS_ComprobanteInfo) As String
            Dim tipo As CLS_TipoComprobanteInfo = New CLS_TipoComprobanteBAL().GetTipoComprobante(ComprobanteInfo.OperationType)
            Return New CLS_PrintTemplateBAL().LookForRPTPublished(New CLS_PrintTemplateInfo With {
                .Name = "Tipo" & ComprobanteInfo.OperationType, .ReportType = "Rpt", .Report = If(tipo IsNot Nothing, tipo.Report, String.Empty)})
        End Function

        ''' <summary>Hands the QR text of the CFDI (SAT's verification address) to the report as parameter "QRCode".</summary>
        Public Sub LoadQRCodeParameters(ReportDocument As Object, ComprobanteInfo As CLS_ComprobanteInfo)
            ReportDocument.SetParameterValue("QRCode", String.Format("https://verificacfdi.facturaelectronica.sat.gob.mx/default.aspx?id={0}&re={1}&rr={2}&tt={3}",
                                                                     ComprobanteInfo.UUID, ComprobanteInfo.EmisorRFC, ComprobanteInfo.ReceptorRfc, ComprobanteInfo.Total))
        End Sub
    End Class
End Namespace
