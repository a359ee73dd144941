Imports System.Globalization
Imports System.IO
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects.SATWSProcess

Namespace BusinessLayer

    ''' <summary>
    ''' Imports the CFDI XML files of a folder (as SAT's download leaves them) into the invoice
    ''' books: the company's own CFDIs into eFact_CFD, the others into eFact_ReceivedCFD.
    ''' </summary>
    Public Class CLS_ImportarCFDISATv2

        Public Property ConnectionString As String

        ''' <summary>Connection string of the book database; empty for the current project.</summary>
        Public Sub New(ConnectionString As String)
            ' A blank or whitespace argument falls back to the system connection string.
            Me.ConnectionString = If(String.IsNullOrWhiteSpace(ConnectionString), [GLOBAL].CONFIG.SystemConnectionString, ConnectionString)
        End Sub

        ''' <summary>
        ''' Imports every *.xml of the folder. A CFDI already in its book is only rewritten when
        ''' Overwrite is set; files are deleted after a good import unless KeepFiles is set.
        ''' Returns "" or the errors, one line per file.
        ''' </summary>
        Public Function StartImport(Solicitud As CLS_SolicitudInfo, Folder As String) As String
            Dim errors As New List(Of String)
            ' A missing folder yields this single message, and nothing is imported.
            If Not Directory.Exists(Folder) Then Return String.Format("No existe la carpeta {0}.", Folder)
            ' The company's RFC decides which book each CFDI goes to. It is "" when
            ' CLS_CompaniaBAL returns no company.
            Dim company As String = If(New CLS_CompaniaBAL With {.ConnectionString = ConnectionString}.GetCompaniaInfo()?.Rfc, String.Empty)
            ' Only the folder itself is scanned; subfolders are ignored.
            For Each file As String In Directory.GetFiles(Folder, "*.xml", SearchOption.TopDirectoryOnly)
                ' Each file has its own Try, so one bad file adds an error line while the
                ' remaining files are still imported.
                Try
                    Import(file, company, Solicitud IsNot Nothing AndAlso Solicitud.Overwrite)
                    ' Runs only when Import returned normally, so failed files stay in the folder.
                    ' A file skipped because its CFDI already exists is also deleted. A Nothing
                    ' Solicitud means no overwrite and delete.
                    If Solicitud Is Nothing OrElse Not Solicitud.KeepFiles Then IO.File.Delete(file)
                Catch ex As Exception
                    errors.Add(String.Format("{0}: {1}", Path.GetFileName(file), ex.Message))
                End Try
            Next
            ' Empty when every file succeeded; otherwise one "file: message" line per failure.
            Return String.Join(Environment.NewLine, errors)
        End Function

        Private Sub Import(file As String, companyRfc As String, overwrite As Boolean)
            Dim xml As String = IO.File.ReadAllText(file)
            Dim root As XElement = XDocument.Parse(xml).Root
            ' The root is matched by local name only, so any CFDI namespace is accepted.
            If root Is Nothing OrElse root.Name.LocalName <> "Comprobante" Then Throw New Exception("No es un CFDI.")
            ' Returns the first descendant with that local name anywhere in the document, or
            ' Nothing.
            Dim element = Function(name As String) root.Descendants().FirstOrDefault(Function(e) e.Name.LocalName = name)
            ' Attribute names are matched case-insensitively and without namespace. A missing
            ' element or attribute yields "".
            Dim attr = Function(e As XElement, name As String) If(e?.Attributes().FirstOrDefault(Function(a) a.Name.LocalName.Equals(name, StringComparison.OrdinalIgnoreCase))?.Value, String.Empty)
            ' The UUID from the stamp is uppercased so that the lookup and the stored value use
            ' one casing.
            Dim uuid As String = attr(element("TimbreFiscalDigital"), "UUID").ToUpperInvariant()
            If uuid = String.Empty Then Throw New Exception("El CFDI no está timbrado.")
            Dim emisor As XElement = element("Emisor")
            Dim receptor As XElement = element("Receptor")
            ' The emitter's Rfc, compared case-insensitively with the company RFC, selects the
            ' issued or the received book.
            Dim book As String = If(attr(emisor, "Rfc").Equals(companyRfc, StringComparison.OrdinalIgnoreCase),
                                    DataLayer.CLS_ComprobanteDAL.IssuedBookName, DataLayer.CLS_ComprobanteDAL.ReceivedBookName)
            Dim dal As New DataLayer.CLS_ComprobanteDAL With {.ConnectionString = ConnectionString, .BookName = book}
            Dim books As New CLS_Book With {.ConnectionString = ConnectionString}
            ' The target book is created on first use from CLS_ComprobanteDAL.Fields.
            If Not books.ChkifBookExists(book) Then books.CreateBook(DataLayer.BookTemplates.Build(String.Empty, book, "Comprobantes", "1.0.0.0", DataLayer.CLS_ComprobanteDAL.Fields))
            Dim existing As DataRow = dal.GetRow(uuid)
            ' An existing CFDI without overwrite returns silently; StartImport counts that as a
            ' success.
            If existing IsNot Nothing AndAlso Not overwrite Then Return

            Dim fecha As Date
            ' The TryParse results are not checked, so an unreadable Fecha leaves Date's default
            ' value and an unreadable Total leaves 0.
            Date.TryParse(attr(root, "Fecha"), CultureInfo.InvariantCulture, DateTimeStyles.None, fecha)
            Dim total As Double
            Double.TryParse(attr(root, "Total"), NumberStyles.Float, CultureInfo.InvariantCulture, total)
            ' Ingreso is kept when TipoDeComprobante is empty or matches no member.
            Dim tipo As TypeCFD = TypeCFD.Ingreso
            For Each t As TypeCFD In [Enum].GetValues(GetType(TypeCFD))
                ' The attribute is matched as a prefix of the enum names; for example "I" selects
                ' Ingreso unless a later member also starts with "I". When several members match,
                ' the last one in enum order wins.
                If t.ToString().StartsWith(attr(root, "TipoDeComprobante"), StringComparison.OrdinalIgnoreCase) AndAlso attr(root, "TipoDeComprobante") <> "" Then tipo = t
            Next
            ' The whole XML text is stored in CFDXML together with the parsed header values.
            Dim values As New List(Of CLS_FieldValues) From {
                New CLS_FieldValues("UUID", uuid), New CLS_FieldValues("Version", attr(root, "Version")), New CLS_FieldValues("OperationType", CInt(tipo)),
                New CLS_FieldValues("FolioSeries", attr(root, "Serie")), New CLS_FieldValues("FolioNumber", attr(root, "Folio")),
                New CLS_FieldValues("InvoiceDate", fecha, FieldType.ftDate), New CLS_FieldValues("EmisorRFC", attr(emisor, "Rfc")),
                New CLS_FieldValues("EmisorName", attr(emisor, "Nombre")), New CLS_FieldValues("ReceptorRfc", attr(receptor, "Rfc")),
                New CLS_FieldValues("ReceptorName", attr(receptor, "Nombre")), New CLS_FieldValues("Total", total), New CLS_FieldValues("CFDXML", xml)}
            If existing Is Nothing Then
                Functions.InsertinBook(book, values, Nothing, ConnectionString)
            Else
                ' An update targets the existing row's NUM_DOC, and the same field list replaces
                ' its values.
                Functions.UpdateinBook(book, values, Nothing, CInt(existing("NUM_DOC")), ConnectionString)
            End If
        End Sub

    End Class

End Namespace
