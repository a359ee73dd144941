Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer

Namespace BusinessLayer

    ''' <summary>The mail templates book (eFact_EmailTemplates), one template per name.</summary>
    Public Class CLS_EmailTemplate

        ''' <summary>
        ''' Book that VerifyDefaultTemplates creates and seeds, and that GetEmailTemplate reads.
        ''' </summary>
        Public Const BookName As String = "eFact_EmailTemplates"
        ''' <summary>
        ''' These constants are values of the Nombre key column. VerifyDefaultTemplates seeds one
        ''' row for each of them, and callers pass them to GetEmailTemplate.
        ''' </summary>
        Public Const ConsultaCancelacionFacturas As String = "ConsultaCancelacionFacturas"
        Public Const SolicitudCancelacionFacturas As String = "SolicitudCancelacionFacturas"
        Public Const AceptarCancelacionDeProveedor As String = "AceptarCancelacionDeProveedor"
        Public Const RechazarCancelacionDeProveedor As String = "RechazarCancelacionDeProveedor"
        Public Const PlantillaDeConsulta As String = "PlantillaDeConsultaDeCancelaciones"
        Public Const PlantillaDeAceptacion As String = "PlantillaDeAceptacionDeCancelaciones"
        Public Const PlantillaDeRechazo As String = "PlantillaDeRechazoDeCancelaciones"

        Public Property ConnectionString As String = [GLOBAL].CONFIG.SystemConnectionString

        Public Shared Function GetBookStructure(AssemblyName As String) As CLS_BookStructure
            ' Nombre is the column GetEmailTemplate filters on. Body is the only spec without a
            ' length part.
            Return DataLayer.BookTemplates.Build(AssemblyName, BookName, "Plantillas de correo", "1.0.0.0",
                                                 "Nombre:CLAVE:100", "EmailSender:TEXTO:250", "DisplayName:TEXTO:250", "Subject:TEXTO:500", "Body:MEMO")
        End Function

        ''' <summary>The template of the name, or Nothing.</summary>
        Public Function GetEmailTemplate(Nombre As String) As CLS_EmailTemplateInfo
            Dim table As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
            ' Returns Nothing instead of throwing when the book's header table is unknown.
            ' VerifyDefaultTemplates creates the book first, so its lookups reach the query.
            If String.IsNullOrEmpty(table) Then Return Nothing
            ' The name goes in as the @Nombre parameter. If several rows share a name, only the
            ' first row the database returns is used, since there is no ORDER BY.
            Dim dt As DataTable = DataLayer.Sql.Table(ConnectionString, String.Format("SELECT * FROM [{0}] WHERE NUM_DOC > 0 AND Nombre = @Nombre", table), "@Nombre", Nombre)
            If dt.Rows.Count = 0 Then Return Nothing
            Dim row As DataRow = dt.Rows(0)
            ' Helper that maps DBNull to an empty string, so every text property of the result is
            ' non-null.
            Dim text = Function(column As String) If(IsDBNull(row(column)), String.Empty, CStr(row(column)))
            ' Nombre is copied from the argument rather than read from the row.
            Return New CLS_EmailTemplateInfo With {.Id = CInt(row("NUM_DOC")), .Nombre = Nombre, .EmailSender = text("EmailSender"),
                                                   .DisplayName = text("DisplayName"), .Subject = text("Subject"), .Body = text("Body")}
        End Function

        ''' <summary>Adds the cancellation notices' templates that are missing.</summary>
        Public Shared Sub VerifyDefaultTemplates()
            Dim bal As New CLS_EmailTemplate
            ' Creates the book from the same structure GetBookStructure builds, with an empty
            ' assembly name, so that the GetEmailTemplate checks below can find its header table.
            Call New CLS_Book With {.ConnectionString = bal.ConnectionString}.CreateBook(GetBookStructure(String.Empty))
            ' Each row holds the name, the subject and the HTML body. The bracketed and @
            ' placeholders are stored verbatim.
            Dim defaults As String(,) = {
                {ConsultaCancelacionFacturas, "Cancelaciones pendientes de respuesta", "<p>[FECHA]</p><p>Solicitudes de cancelación pendientes:</p><p>[MESSAGE]</p>"},
                {SolicitudCancelacionFacturas, "Solicitud de cancelación del CFDI [UUID]", "<p>[EMISOR] solicita la cancelación del CFDI [SERIE]-[FOLIO] ([UUID]) por [TOTAL]. Motivo: [MOTIVO]</p>"},
                {AceptarCancelacionDeProveedor, "Cancelación aceptada: [UUID]", "<p>[RECEPTOR] aceptó la cancelación del CFDI [SERIE]-[FOLIO] ([UUID]) el [FECHA]. [MOTIVO]</p>"},
                {RechazarCancelacionDeProveedor, "Cancelación rechazada: [UUID]", "<p>[RECEPTOR] rechazó la cancelación del CFDI [SERIE]-[FOLIO] ([UUID]) el [FECHA]. Motivo: [MOTIVO]</p>"},
                {PlantillaDeConsulta, "INFOSAT: Consulta de solicitudes de cancelación.", "<h3>@NombreEmpresa</h3><p>@FechaCompleta @HoraCompleta</p><p>Estimado @AdmProv,</p><p>@MSJSolicitudesCancelacion</p>@Tabla"},
                {PlantillaDeAceptacion, "INFOSAT: Solicitudes de cancelación aceptadas.", "<h3>@NombreEmpresa</h3><p>@FechaCompleta @HoraCompleta</p><p>Estimado @AdmProv,</p><p>Se aceptaron las solicitudes de cancelación siguientes:</p>@Tabla<p>@TextoComentario</p>"},
                {PlantillaDeRechazo, "INFOSAT: Solicitudes de cancelación rechazadas.", "<h3>@NombreEmpresa</h3><p>@FechaCompleta @HoraCompleta</p><p>Estimado @AdmProv,</p><p>Se rechazaron las solicitudes de cancelación siguientes:</p>@Tabla<p>@TextoComentario</p>"}}
            ' Walks the rows of the two-dimensional array; GetLength(0) is the row count.
            For i As Integer = 0 To defaults.GetLength(0) - 1
                ' Inserts only names that are missing, so a template already in the book, edited
                ' or not, is never overwritten, and rerunning adds only new names.
                If bal.GetEmailTemplate(defaults(i, 0)) Is Nothing Then
                    ' Every seeded template gets the same sender and display name; only the name,
                    ' subject and body differ per row.
                    Functions.InsertinBook(BookName, New List(Of CLS_FieldValues) From {New CLS_FieldValues("Nombre", defaults(i, 0)),
                        New CLS_FieldValues("EmailSender", "notificaciones@correo.example"), New CLS_FieldValues("DisplayName", "Cancelaciones CFDI"), New CLS_FieldValues("Subject", defaults(i, 1)),
                        New CLS_FieldValues("Body", defaults(i, 2))}, Nothing, bal.ConnectionString)
                End If
            Next
        End Sub

    End Class

End Namespace
