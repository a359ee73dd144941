' Shows invoice documents to the user in one of three ways: a DevExpress preview built from a
' layout stored as text, a modal form that shows a published rpt file, or a stored PDF written to
' a local temp folder and opened as a new process. The two ShowPreviewSelector overloads gather
' the XML, print rule, series and document type, then pick the rpt path or the XtraReport path
' from a report type. The shorter ShowPreviewReport and ShowPreviewReportEx overloads look up the
' series or pass Nothing for the template, then hand off to the fuller forms. Every routine except
' ShowPreFacturas catches exceptions and shows the message in a box instead of rethrowing.
' ShowPreviewPDF can first render a PDF through Crystal Reports, store it and update the send
' status before it reads the stored bytes back.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraReports.UI
Imports LORVAVEX.PROCNASA.[GLOBAL]

Public Class CLS_FacturaPreview

    ''' <summary>
    ''' Changes the caller's object: CFDXML is always replaced when IsInGuardata is set, and
    ''' otherwise is filled only when it is empty. The XML is loaded before the print rule, series
    ''' and document type are read, and idPAG reaches only the rpt path.
    ''' </summary>
    Public Shared Sub ShowPreviewSelector(ByVal ComprobanteInfo As CLS_ComprobanteInfo, Optional ByVal idPAG As Integer = 0)
        Try
            Dim cbl As New Facturak.BusinessLayer.CLS_ComprobanteBAL
            If ComprobanteInfo.IsInGuardata Then
                ' Documents held in Guardata are always fetched again by UUID, even when CFDXML
                ' already holds a value.
                ComprobanteInfo.CFDXML = cbl.GetGenericXMLInGuardata(ComprobanteInfo.UUID)
            Else
                ' Outside Guardata, an existing XML string is kept, and only an empty or Nothing
                ' value causes a fetch.
                ComprobanteInfo.CFDXML = If(String.IsNullOrEmpty(ComprobanteInfo.CFDXML), cbl.GetGenericXML(ComprobanteInfo), ComprobanteInfo.CFDXML)
            End If

            Dim ptbl As CLS_PrintTemplateInfo = cbl.GetComprobantePrintRule(ComprobanteInfo)

            Dim sBL As New Facturak.BusinessLayer.CLS_SerieBAL
            Dim si As CLS_SerieInfo = sBL.GetSeriesBySerie(ComprobanteInfo.FolioSeries)

            Dim tc As New CLS_TipoComprobanteBAL
            Dim tci As CLS_TipoComprobanteInfo = tc.GetTipoComprobante(ComprobanteInfo.OperationType)

            ' The report type starts empty and takes the document type's value. A print rule, if
            ' one exists, overrides it even when its own value is empty. Example: type "Rpt" with
            ' no rule selects the rpt form, but type "Rpt" with a rule whose ReportType is empty
            ' leaves rt empty and selects ShowPreviewReportEx.
            Dim rt As String = ""
            If tci IsNot Nothing Then
                rt = tci.ReportType
            End If
            If ptbl IsNot Nothing Then
                rt = ptbl.ReportType
            End If

            ' The comparison ignores case, so "rpt" or "RPT" also select the rpt form. Any other
            ' value, including an empty one, goes to the XtraReport preview.
            If String.Compare(rt, "Rpt", True) = 0 Then 'Prioridad al rpt
                ShowPreviewReport(ComprobanteInfo, si, ptbl, idPAG)
            Else
                ShowPreviewReportEx(ComprobanteInfo, si, ptbl)
            End If
        Catch ex As Exception
            MessageBox.Show($"ShowPreviewSelector{ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Previews an operation, not a stored comprobante. GetFakeComprobante builds the comprobante
    ''' from the operation, and the caller supplies the series and type instead of having them
    ''' looked up. The rpt path always receives IdPAG 0.
    ''' </summary>
    Public Shared Sub ShowPreviewSelector(ByVal OperacionInfo As CLS_OperacionInfo, ByVal SerieInfo As CLS_SerieInfo, ByVal TipoInfo As CLS_TipoComprobanteInfo)
        Try

            Dim obl As New CLS_OperacionBAL
            Dim ComprobanteInfo As CLS_ComprobanteInfo = obl.GetFakeComprobante(OperacionInfo, Nothing)
            Dim cbl As New Facturak.BusinessLayer.CLS_ComprobanteBAL
            Dim ptbl As CLS_PrintTemplateInfo = cbl.GetComprobantePrintRule(ComprobanteInfo)

            Dim rt As String = ""
            If TipoInfo IsNot Nothing Then
                rt = TipoInfo.ReportType
            End If
            If ptbl IsNot Nothing Then
                rt = ptbl.ReportType
            End If

            If String.Compare(rt, "Rpt", True) = 0 Then 'Prioridad al rpt
                ShowPreviewReport(ComprobanteInfo, SerieInfo, ptbl, 0)
            Else
                ShowPreviewReportEx(ComprobanteInfo, SerieInfo, ptbl)
            End If
        Catch ex As Exception
            MessageBox.Show($"ShowPreviewSelector: {ex.Message}")
        End Try
    End Sub


#Region "ShowPreview"
    ''' <summary>
    ''' Needs a series found from FolioSeries with BookId greater than zero. Otherwise the thrown
    ''' exception is caught below and shown as a message. A Nothing comprobante returns silently.
    ''' </summary>
    Public Shared Sub ShowPreviewReportEx(ByVal ComprobanteInfo As CLS_ComprobanteInfo)
        Try
            If ComprobanteInfo IsNot Nothing Then
                Dim sBL As New Facturak.BusinessLayer.CLS_SerieBAL
                Dim si As CLS_SerieInfo = sBL.GetSeriesBySerie(ComprobanteInfo.FolioSeries)
                If si IsNot Nothing AndAlso si.BookId > 0 Then
                    ShowPreviewReportEx(ComprobanteInfo, si)
                Else
                    Throw New Exception("No se encuentra el Book para la serie seleccionada.")
                End If

            End If
        Catch ex As Exception
            MessageBox.Show($"{ex.Message}")
        End Try
    End Sub
    ''' <summary>
    ''' A Nothing comprobante is reported to the user here, unlike the one-argument form. No print
    ''' template is passed, so only the document type's layout can apply.
    ''' </summary>
    Public Shared Sub ShowPreviewReportEx(ByVal ComprobanteInfo As CLS_ComprobanteInfo, ByVal SerieInfo As CLS_SerieInfo)
        Try
            If ComprobanteInfo IsNot Nothing Then
                ShowPreviewReportEx(ComprobanteInfo, SerieInfo, Nothing)
            Else
                Throw New Exception("No recibí los parámetros necesarios para ejecutar esta función.")
            End If
        Catch ex As Exception
            MessageBox.Show($"{ex.Message}")
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The data set from GetReportDataSource controls whether anything opens: with no data set or
    ''' zero tables the user gets a message. The layout text comes from the document type, and a
    ''' print template's Report replaces it. If the text is blank, the built-in XtraReportFactura is
    ''' used instead. Both reports read their data from the facturaPDF.xml path in the temp
    ''' directory, the file that ShowPreviewComprobanteEx writes.
    ''' </summary>
    Public Shared Sub ShowPreviewReportEx(ByVal ComprobanteInfo As CLS_ComprobanteInfo, ByVal SerieInfo As CLS_SerieInfo, ByVal PrintTemplateInfo As CLS_PrintTemplateInfo)
        Dim gm As String = gSystemConfig.TempDirectory & "\facturaPDF.xml"
        Dim sh As String = gSystemConfig.TempDirectory & "\facturaSCH.xml"

        Dim ads As Data.DataSet
        Dim tRepHtml As DevExpress.XtraReports.UI.XtraReport
        Dim rFactura As XtraReportFactura
        Dim rBL As Facturak.BusinessLayer.CLS_ComprobanteBAL
        Try
            If ComprobanteInfo IsNot Nothing Then

                Dim tcbl As New CLS_TipoComprobanteBAL
                Dim tci As CLS_TipoComprobanteInfo = tcbl.GetTipoComprobante(ComprobanteInfo.OperationType)
                rBL = New Facturak.BusinessLayer.CLS_ComprobanteBAL
                ads = rBL.GetReportDataSource(ComprobanteInfo, SerieInfo)

                If Not (ads Is Nothing) AndAlso ads.Tables.Count > 0 Then
                    Dim tReportText As String = ""
                    If tci IsNot Nothing Then
                        tReportText = tci.Report
                    End If
                    If PrintTemplateInfo IsNot Nothing Then
                        tReportText = PrintTemplateInfo.Report
                    End If
                    If Not String.IsNullOrWhiteSpace(tReportText) Then
                        ' The layout string goes into a MemoryStream. Flush pushes the writer's
                        ' buffer into the stream, and the position is rewound to 0, so FromStream
                        ' reads the whole layout from its start. The Using block disposes the
                        ' writer and its stream when the block ends.
                        Using s As New System.IO.StreamWriter(New System.IO.MemoryStream)
                            s.Write(tReportText)
                            s.Flush()
                            s.BaseStream.Position = 0
                            tRepHtml = DevExpress.XtraReports.UI.XtraReport.FromStream(s.BaseStream, True)
                            ' Only cancelled documents get the "CANCELADO" watermark, and the rest
                            ' get an empty one.
                            tRepHtml.Watermark.Text = CStr(IIf(ComprobanteInfo.IsCancelled, "CANCELADO", ""))
                            tRepHtml.XmlDataPath = gm
                            tRepHtml.ShowPreview()
                        End Using
                    Else
                        ' This fallback opens with ShowPreviewDialog, so it waits for the user,
                        ' while the layout path above uses ShowPreview.
                        rFactura = New XtraReportFactura
                        rFactura.XmlDataPath = gm
                        rFactura.ShowPreviewDialog()
                    End If
                Else
                    MessageBox.Show("No fue posible obtener el origen de datos del reporte.")
                End If
            End If
        Catch ex As Exception
            MessageBox.Show($"{ex.Message}")
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Uses GetComprobanteDataSource, not GetReportDataSource. It writes that data set to
    ''' facturaPDF.xml, overwriting the file each time, before it points the built-in report at it.
    ''' No stored layout or series takes part.
    ''' </summary>
    Public Shared Sub ShowPreviewComprobanteEx(ByVal ComprobanteInfo As CLS_ComprobanteInfo)
        Dim gm As String = gSystemConfig.TempDirectory & "\facturaPDF.xml"
        Dim sh As String = gSystemConfig.TempDirectory & "\facturaSCH.xml"
        Try
            If ComprobanteInfo IsNot Nothing Then

                Dim rBL As New Facturak.BusinessLayer.CLS_ComprobanteBAL
                Dim ads As Data.DataSet = rBL.GetComprobanteDataSource(ComprobanteInfo)
                If Not (ads Is Nothing) AndAlso ads.Tables.Count > 0 Then
                    ads.WriteXml(gm)
                    Dim rFactura As New XtraReportFactura
                    rFactura.XmlDataPath = gm
                    rFactura.ShowPreview()
                Else
                    MessageBox.Show("No fue posible obtener el origen de datos del reporte.")
                End If
            End If
        Catch ex As Exception
            MessageBox.Show($"{ex.Message}")
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' Does for the rpt form what the one-argument ShowPreviewReportEx does: finds the series from
    ''' FolioSeries and needs BookId greater than zero, or the user sees an error message.
    ''' </summary>
    Public Shared Sub ShowPreviewReport(ByVal ComprobanteInfo As CLS_ComprobanteInfo)
        Try
            If ComprobanteInfo IsNot Nothing Then
                Dim sBL As New Facturak.BusinessLayer.CLS_SerieBAL
                Dim si As CLS_SerieInfo = sBL.GetSeriesBySerie(ComprobanteInfo.FolioSeries)
                If si IsNot Nothing AndAlso si.BookId > 0 Then
                    ShowPreviewReport(ComprobanteInfo, si)
                Else
                    Throw New Exception("No se encuentra el Book para la serie seleccionada.")
                End If

            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' A Nothing comprobante is ignored silently. No print template is passed, so the rpt comes
    ''' from the comprobante's own lookup.
    ''' </summary>
    Public Shared Sub ShowPreviewReport(ByVal ComprobanteInfo As CLS_ComprobanteInfo, ByVal SerieInfo As CLS_SerieInfo)
        Try
            If ComprobanteInfo IsNot Nothing Then
                ShowPreviewReport(ComprobanteInfo, SerieInfo, Nothing)
            End If
        Catch ex As Exception
            MessageBox.Show($"{ex.Message}")
        End Try
    End Sub
    ''' <summary>
    ''' Opens xFER110012 modally and maximized, with the data set, the comprobante, the rpt path and
    ''' IdPAG. The rpt path joins TempDirectory directly to the string that LookForRPTPublished
    ''' returns, with no separator added in between.
    ''' </summary>
    Public Shared Sub ShowPreviewReport(ByVal ComprobanteInfo As CLS_ComprobanteInfo, ByVal SerieInfo As CLS_SerieInfo, ByVal PrintTemplateInfo As CLS_PrintTemplateInfo, Optional IdPAG As Integer = 0)
        Dim ads As Data.DataSet
        Dim rBL As Facturak.BusinessLayer.CLS_ComprobanteBAL
        Try
            If ComprobanteInfo IsNot Nothing Then
                rBL = New Facturak.BusinessLayer.CLS_ComprobanteBAL
                ads = rBL.GetReportDataSource(ComprobanteInfo, SerieInfo)
                Dim tReportPath As String

                If Not (ads Is Nothing) AndAlso ads.Tables.Count > 0 Then
                    ' A print template's published rpt is preferred, and the comprobante's own rpt
                    ' is used only when no template is given.
                    If PrintTemplateInfo IsNot Nothing Then
                        Dim ptbl As New CLS_PrintTemplateBAL
                        tReportPath = gSystemConfig.TempDirectory & ptbl.LookForRPTPublished(PrintTemplateInfo)
                    Else
                        tReportPath = gSystemConfig.TempDirectory & rBL.LookForRPTPublished(ComprobanteInfo)
                    End If
                    ' The temp directory is created when missing, before the form opens with a
                    ' path inside it.
                    If Not System.IO.Directory.Exists(gSystemConfig.TempDirectory) Then System.IO.Directory.CreateDirectory(gSystemConfig.TempDirectory)
                    ' Using disposes the form once its modal dialog closes.
                    Using xfer As New xFER110012
                        With xfer
                            .ReportSource = ads
                            .ComprobanteInfo = ComprobanteInfo
                            .RPTPath = tReportPath
                            .WindowState = FormWindowState.Maximized
                            .IdPAG = IdPAG
                            .ShowDialog()
                        End With
                    End Using

                Else
                    MessageBox.Show("No fue posible obtener el origen de datos del reporte.")
                End If
            End If
        Catch ex As Exception
            MessageBox.Show($"{ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Opens xFEC500010 modally. This method has no Try, so its exceptions reach the caller.
    ''' </summary>
    Public Shared Sub ShowPreFacturas()
        Dim f As New xFEC500010
        f.ShowDialog()
    End Sub
#End Region

#Region "ShowPreview PDF, CBB"


    ''' <summary>
    ''' Reads the "SATReport" attachment from the book with the id that GetId returns for
    ''' "eFact_ReceivedCFD", keyed by the comprobante Id. It writes the bytes under MINETRATEMP in
    ''' the current directory and starts a process for that file. An Id of zero or less does
    ''' nothing.
    ''' </summary>
    Public Shared Sub ShowPreviewCBB(ByVal ComprobanteInfo As CLS_ComprobanteInfo)

        Try
            If ComprobanteInfo.Id > 0 Then
                Dim o As Integer = ComprobanteInfo.Id
                Dim comprobanteBL As New Facturak.BusinessLayer.CLS_ComprobanteBAL
                If o > 0 Then
                    Dim bookBL As New CoreFoundation.eBOOK.BusinessLayer.CLS_Book
                    Dim feBL As New CoreFoundation.eBook.BusinessLayer.CLS_FileFieldAttachmentBAL
                    Dim bpdf As Integer = bookBL.GetId("eFact_ReceivedCFD")
                    ' The stored file name is looked up first. A blank name skips the rest without
                    ' any message.
                    Dim bn As String = comprobanteBL.GetUploadPDFFileName(bpdf, ComprobanteInfo.Id, "SATReport", config.SystemConnectionString)
                    If Not String.IsNullOrWhiteSpace(bn) Then
                        Dim d As String = Environment.CurrentDirectory + "\MINETRATEMP\"
                        Dim di As New System.IO.DirectoryInfo(d)
                        If Not di.Exists Then
                            di.Create()
                        End If
                        ' The 14-digit timestamp down to the second goes before the stored name,
                        ' so opens in different seconds get separate files. Two opens within the
                        ' same second target the same path.
                        Dim pn As String = Format(Now, "yyyyMMddHHmmss")
                        Dim fpn As String = d + pn + bn
                        Try
                            Dim bdo As Integer = bookBL.GetId("eFact_ReceivedCFD")
                            Dim df() As Byte = comprobanteBL.GetFileDataBytes(bdo, ComprobanteInfo.Id, "SATReport", config.SystemConnectionString)
                            ' A Nothing byte array means nothing is written or opened, and no
                            ' message is shown.
                            If df IsNot Nothing Then
                                PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(fpn, df)
                                Dim procStartInfo As New ProcessStartInfo(fpn) With {.WorkingDirectory = d}
                                Dim proc As New Process()
                                proc.StartInfo = procStartInfo
                                proc.Start()
                            End If
                        Catch ex As Exception
                            MessageBox.Show(ex.Message)
                        End Try
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show($"ShowPreviewCBB: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' With Comprobante True the PDF is keyed by ComprobanteBookId and Id, and otherwise by
    ''' OperationBookId and OperationId. Both modes still need Id and OperationBookId greater than
    ''' zero. A new PDF is produced only in Comprobante mode and only when no stored file name
    ''' exists.
    ''' </summary>
    Public Shared Sub ShowPreviewPDF(ByVal ComprobanteInfo As CLS_ComprobanteInfo, Optional Comprobante As Boolean = False)
        Try
            If ComprobanteInfo.Id > 0 Then
                Dim o As Integer = ComprobanteInfo.OperationBookId
                Dim comprobanteBL As New Facturak.BusinessLayer.CLS_ComprobanteBAL
                If o > 0 Then
                    Dim bookBL As New CoreFoundation.eBOOK.BusinessLayer.CLS_Book
                    Dim feBL As New CoreFoundation.eBook.BusinessLayer.CLS_FileFieldAttachmentBAL
                    Dim bn As String
                    If Comprobante Then
                        bn = comprobanteBL.GetUploadPDFFileName(ComprobanteInfo.ComprobanteBookId, ComprobanteInfo.Id, "PDFFile", config.SystemConnectionString)
                    Else
                        bn = comprobanteBL.GetUploadPDFFileName(ComprobanteInfo.OperationBookId, ComprobanteInfo.OperationId, "PDFFile", config.SystemConnectionString)
                    End If

                    If Comprobante And String.IsNullOrWhiteSpace(bn) Then
                        Dim cb As New Facturak.BusinessLayer.CLS_ComprobanteBAL With {.ConnectionString = config.SystemConnectionString}
                        Dim pt As CLS_PrintTemplateInfo = cb.GetComprobantePrintRule(ComprobanteInfo)
                        Dim cfg As New CoreFoundation.Estuder.BusinessLayer.CLS_ClientConfiguration
                        Dim cfgI As CoreFoundation.Estuder.EntityObjects.CLS_EstuderConfigurationInfo = cfg.GetConfig
                        Dim repS As String
                        ' The ReportDocument is created outside the inner Try, so the Finally can
                        ' close and dispose it on every path, including a failed load or export.
                        Dim rDoc As New CrystalDecisions.CrystalReports.Engine.ReportDocument
                        Try

                        Dim ads As Data.DataSet = Nothing
                        Dim df As String = ""
                        Dim ser As New Facturak.BusinessLayer.CLS_SerieBAL With {.ConnectionString = config.SystemConnectionString}
                        Dim si As CLS_SerieInfo = ser.GetSeriesBySerie(ComprobanteInfo.FolioSeries)


                        ads = cb.GetReportDataSource(ComprobanteInfo, si)

                        ' Uses the same rpt choice as ShowPreviewReport: the template's published
                        ' file if a rule exists, otherwise the comprobante's own.
                        If pt IsNot Nothing Then
                            Dim ptbl As New CLS_PrintTemplateBAL
                            repS = gSystemConfig.TempDirectory & ptbl.LookForRPTPublished(pt)
                        Else
                            repS = gSystemConfig.TempDirectory & cb.LookForRPTPublished(ComprobanteInfo)
                        End If

                        ' The rpt must be loaded before SetDataSource and LoadQRCodeParameters act
                        ' on the document.
                        rDoc.Load(repS)
                        rDoc.SetDataSource(ads)
                        cb.LoadQRCodeParameters(rDoc, ComprobanteInfo)
                        ' The base name is TempDirectory, the trimmed series, the folio, an
                        ' underscore and a 14-digit timestamp. Example: series "A " and folio 15
                        ' give TempDirectory followed by "A15_" and the timestamp digits, and
                        ' ".pdf" is added when the file name is set.
                        df = $"{gSystemConfig.TempDirectory}{si.Serie.Trim}{ComprobanteInfo.FolioNumber}_{Format(Now, "yyyyMMddHHmmss")}"

                        Dim dfo As New CrystalDecisions.Shared.DiskFileDestinationOptions() With {
                        .DiskFileName = $"{df}.pdf"
                        }

                        rDoc.ExportOptions.ExportDestinationType = CrystalDecisions.[Shared].ExportDestinationType.DiskFile
                        rDoc.ExportOptions.ExportFormatType = CrystalDecisions.[Shared].ExportFormatType.WordForWindows
                        rDoc.ExportOptions.ExportFormatOptions = New CrystalDecisions.[Shared].PdfRtfWordFormatOptions()
                        rDoc.ExportOptions.ExportFormatType = CrystalDecisions.[Shared].ExportFormatType.PortableDocFormat
                        ' The file goes to the disk path in dfo, and Export writes it there.
                        rDoc.ExportOptions.DestinationOptions = dfo
                        rDoc.Export()

                        Dim gc As New Facturak.BusinessLayer.CLS_GeneralConfigBAL
                        Dim gci As CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo = gc.LoadGeneralConfiguracion
                        ' The new PDF is stored in the database only when the general
                        ' configuration enables SavePDFInDB and the comprobante has no PDFFile
                        ' yet. The file must also exist on disk before it is uploaded against
                        ' ComprobanteBookId with the user's initials.
                        If gci.SavePDFInDB And ComprobanteInfo.PDFFile.Trim = "" Then

                            ComprobanteInfo.PDFFile = $"{df}.pdf"
                            If Not String.IsNullOrEmpty(ComprobanteInfo.PDFFile) AndAlso System.IO.File.Exists(ComprobanteInfo.PDFFile) Then
                                Dim feBW As New CoreFoundation.eBook.BusinessLayer.CLS_FileFieldAttachmentBAL With {.ConnectionString = config.SystemConnectionString}
                                feBW.UploadFile(ComprobanteInfo.ComprobanteBookId, "E", ComprobanteInfo.Id, "PDFFile", gUsuario.Iniciales, ComprobanteInfo.PDFFile)
                            End If

                        End If

                        ' PDFFile points to the new file whether or not it was uploaded, and
                        ' SetStatusEnvio then receives the comprobante with that path.
                        ComprobanteInfo.PDFFile = $"{df}.pdf"
                        cb.SetStatusEnvio(ComprobanteInfo)


                        dfo = Nothing

                        ' The stored name is read again after generation, so the block below can
                        ' open a PDF that was just uploaded. If nothing was uploaded, bn stays
                        ' blank and nothing opens.
                        If Comprobante Then
                            bn = comprobanteBL.GetUploadPDFFileName(ComprobanteInfo.ComprobanteBookId, ComprobanteInfo.Id, "PDFFile", config.SystemConnectionString)
                        Else
                            bn = comprobanteBL.GetUploadPDFFileName(ComprobanteInfo.OperationBookId, ComprobanteInfo.OperationId, "PDFFile", config.SystemConnectionString)
                        End If


                        Finally
                            rDoc.Close()
                            rDoc.Dispose()
                        End Try
                    End If

                    ' This open step runs for both modes and uses the same key pair that chose bn,
                    ' so the bytes match the name found.
                    If Not String.IsNullOrWhiteSpace(bn) Then
                        Dim d As String = Environment.CurrentDirectory + "\MINETRATEMP\"
                        Dim di As New System.IO.DirectoryInfo(d)
                        If Not di.Exists Then
                            di.Create()
                        End If
                        Dim pn As String = Format(Now, "yyyyMMddHHmmss")
                        Dim fpn As String = d + pn + bn
                        Try
                            Dim df() As Byte
                            If Comprobante Then
                                df = comprobanteBL.GetFileDataBytes(ComprobanteInfo.ComprobanteBookId, ComprobanteInfo.Id, "PDFFile", config.SystemConnectionString)
                            Else
                                df = comprobanteBL.GetFileDataBytes(ComprobanteInfo.OperationBookId, ComprobanteInfo.OperationId, "PDFFile", config.SystemConnectionString)
                            End If
                            If df IsNot Nothing Then
                                PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(fpn, df)
                                Dim procStartInfo As New ProcessStartInfo(fpn) With {.WorkingDirectory = d}
                                Dim proc As New Process()
                                proc.StartInfo = procStartInfo
                                proc.Start()
                            End If
                        Catch ex As Exception
                            MessageBox.Show(ex.Message)
                        End Try
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show($"ShowPreviewCBB: {ex.Message}")
        End Try
    End Sub
    ''' <summary>
    ''' Works like the open step of ShowPreviewPDF, but for the "PDFFile_ACUSE" field, and it never
    ''' generates a file. If no file name or bytes are stored, it does nothing and shows no message.
    ''' </summary>
    Public Shared Sub ShowPreviewPDF2(ByVal ComprobanteInfo As CLS_ComprobanteInfo, Optional Comprobante As Boolean = False)
        Try
            If ComprobanteInfo.Id > 0 Then
                Dim o As Integer = ComprobanteInfo.OperationBookId
                Dim comprobanteBL As New Facturak.BusinessLayer.CLS_ComprobanteBAL
                If o > 0 Then
                    Dim bookBL As New CoreFoundation.eBOOK.BusinessLayer.CLS_Book
                    Dim feBL As New CoreFoundation.eBook.BusinessLayer.CLS_FileFieldAttachmentBAL
                    Dim bn As String
                    If Comprobante Then
                        bn = comprobanteBL.GetUploadPDFFileName(ComprobanteInfo.ComprobanteBookId, ComprobanteInfo.Id, "PDFFile_ACUSE", config.SystemConnectionString)
                    Else
                        bn = comprobanteBL.GetUploadPDFFileName(ComprobanteInfo.OperationBookId, ComprobanteInfo.OperationId, "PDFFile_ACUSE", config.SystemConnectionString)
                    End If


                    If Not String.IsNullOrWhiteSpace(bn) Then
                        Dim d As String = Environment.CurrentDirectory + "\MINETRATEMP\"
                        Dim di As New System.IO.DirectoryInfo(d)
                        If Not di.Exists Then
                            di.Create()
                        End If
                        Dim pn As String = Format(Now, "yyyyMMddHHmmss")
                        Dim fpn As String = d + pn + bn
                        Try
                            Dim df() As Byte
                            If Comprobante Then
                                df = comprobanteBL.GetFileDataBytes(ComprobanteInfo.ComprobanteBookId, ComprobanteInfo.Id, "PDFFile_ACUSE", config.SystemConnectionString)
                            Else
                                df = comprobanteBL.GetFileDataBytes(ComprobanteInfo.OperationBookId, ComprobanteInfo.OperationId, "PDFFile_ACUSE", config.SystemConnectionString)
                            End If
                            If df IsNot Nothing Then
                                PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(fpn, df)
                                Dim procStartInfo As New ProcessStartInfo(fpn) With {.WorkingDirectory = d}
                                Dim proc As New Process()
                                proc.StartInfo = procStartInfo
                                proc.Start()
                            End If
                        Catch ex As Exception
                            MessageBox.Show(ex.Message)
                        End Try
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show($"ShowPreview: {ex.Message}")
        End Try
    End Sub

#End Region
End Class
