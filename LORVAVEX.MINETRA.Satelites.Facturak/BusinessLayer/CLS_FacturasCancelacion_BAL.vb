Imports System.IO
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer

Namespace BusinessLayer

    ''' <summary>The cancellation book (eFactCancelacion): pending lists, history, status and acknowledgements.</summary>
    Public Class CLS_FacturasCancelacion_BAL
        Inherits DataLayer.CLS_FacturasCancelacion_DAL

        ''' <summary>
        ''' Name checked before creating the procedure and returned to the report by
        ''' GetOrCreateReportCancelacionesPendientes.
        ''' </summary>
        Public Const ProcedureCancelacionesPendientes As String = "SP_CancelaNet_CancelacionesPendientes"

        Public Function GetBookStructure(AssemblyName As String) As CLS_BookStructure
            ' FechaConsulta_, which GetLastVerify reads from the detail table, is among the specs
            ' ending in D, the same marker the other trailing-underscore fields carry.
            Return DataLayer.BookTemplates.Build(AssemblyName, BookName, "Cancelaciones de CFDI", "1.0.0.0",
                "Tipo:NUMERO", "RFCEmisor:TEXTO:13", "RFCReceptor:TEXTO:13", "EmailEmisor:TEXTO:500", "EmailReceptor:TEXTO:500", "UUID:CLAVE:40",
                "FolioSerie:TEXTO:25", "FolioNumber:TEXTO:40", "TipoComprobante:TEXTO:1", "FechaEmision:FECHA", "Total:NUMERO",
                "EstatusCancelacion:NUMERO", "EsCancelable:NUMERO", "FechaCancelacion:FECHA", "FechaSolicitud:FECHA", "FechaSolicitudCancelacion:FECHA",
                "ComprobanteBookId:NUMERO", "ComprobanteId:NUMERO", "OperacionBookId:NUMERO", "OperacionId:NUMERO",
                "EmisorRazonSocial:TEXTO:250", "ReceptorRazonSocial:TEXTO:250", "MotivoCancelacion:TEXTO:500", "Estatus:TEXTO:20", "UsuarioEstatus:TEXTO:50",
                "MotivoSAT:TEXTO:2", "FolioSustitucion:TEXTO:40", "AcuseCancelacionSolicitud:ARCHIVO:500", "AcuseCancelacionFinal:ARCHIVO:500",
                "ConteoSolicitud:NUMERO", "FolioCancelacionERP:TEXTO:40", "MotivoCancelacionERP:TEXTO:500", "MotivoCancelacionSAT:TEXTO:2", "UUIDSustitucionSAT:TEXTO:40",
                "UsuarioContesto:TEXTO:50", "Respuesta:TEXTO:500",
                "FechaConsulta_:FECHA::D", "Usuario_:TEXTO:50:D", "FolioNumber_:TEXTO:40:D", "FolioSerie_:TEXTO:25:D", "UUID_:TEXTO:40:D", "PSECFDI_:NUMERO::D")
        End Function

        ''' <summary>The requests of the type asked (only those in process when asked so), newest first.</summary>
        Public Function GetCancelacionesPendientes(TipoPendiente As CLS_FacturasCancelacion_Info.eTipoCancelacion, OnlyInProcess As Boolean) As DataTable
            ' @Todas reverses OnlyInProcess. With OnlyInProcess True, @Todas is 0 and
            ' EstatusCancelacion must equal EnProceso. With False, @Todas is 1 and the status test
            ' is satisfied for every row.
            Return GetTable("Tipo = @Tipo AND (@Todas = 1 OR EstatusCancelacion = @Estatus)", "@Tipo", CInt(TipoPendiente),
                            "@Todas", If(OnlyInProcess, 0, 1), "@Estatus", CInt(CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso))
        End Function

        ''' <summary>Writes only the status fields (EstatusCancelacion, FechaCancelacion, MotivoCancelacion, Estatus).</summary>
        Public Function UpdateEstatusCancelacion(CancelacionInfo As CLS_FacturasCancelacion_Info) As Integer
            ' With no Id, the row is located by UUID. When none is found, 0 is returned without
            ' writing anything; otherwise the found Id is stored back into the caller's object.
            If CancelacionInfo.Id <= 0 Then
                Dim found As CLS_FacturasCancelacion_Info = GetCancelacionInfo(CancelacionInfo.UUID)
                If found Is Nothing Then Return 0
                CancelacionInfo.Id = found.Id
            End If
            ' Only these status columns are written; the other columns of the request keep their
            ' stored values.
            Dim values As New List(Of CLS_FieldValues) From {
                New CLS_FieldValues("EstatusCancelacion", CInt(CancelacionInfo.EstatusCancelacion), CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftInt),
                New CLS_FieldValues("MotivoCancelacion", CancelacionInfo.MotivoCancelacion),
                New CLS_FieldValues("Estatus", CancelacionInfo.Estatus)}
            ' FechaCancelacion is sent only when it has a value, so a missing date leaves the
            ' stored date as it was instead of clearing it.
            If CancelacionInfo.FechaCancelacion.HasValue Then values.Add(New CLS_FieldValues("FechaCancelacion", CancelacionInfo.FechaCancelacion.Value, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftDate))
            ' Returns whatever UpdateinBook returns for this Id.
            Return Functions.UpdateinBook(BookName, values, Nothing, CancelacionInfo.Id, ConnectionString)
        End Function

        ''' <summary>The requests of the UUIDs given.</summary>
        Public Function GetCancelaciones(UUIDs As List(Of String)) As DataTable
            Dim args As New List(Of Object)
            ' InList appends one parameter per UUID to args and returns the IN list text. A
            ' Nothing list is treated as an empty one.
            Dim inList As String = DataLayer.Sql.InList(If(UUIDs, New List(Of String)).Cast(Of Object), args)
            ' The UUID parameters collected by InList are passed together with the IN text.
            Return GetTable("UUID IN " & inList, args.ToArray())
        End Function

        ''' <summary>The history lines of the requests given by Id.</summary>
        Public Function GetCancelacionesDetails(Ids As List(Of Integer)) As DataTable
            Return GetDetails(Ids)
        End Function

        ''' <summary>
        ''' Requests whose type, cancellation status and UUID all match.
        ''' </summary>
        Public Function GetCancelacionesInfo(UUIDs As List(Of String), Tipo As CLS_FacturasCancelacion_Info.eTipoCancelacion, Estatus As CLS_ComprobanteInfo.eEstatusCancelacion) As List(Of CLS_FacturasCancelacion_Info)
            ' @Tipo and @Estatus come first; InList appends the UUID parameters after them, so a
            ' single array carries every parameter of the filter.
            Dim args As New List(Of Object) From {"@Tipo", CInt(Tipo), "@Estatus", CInt(Estatus)}
            Dim inList As String = DataLayer.Sql.InList(If(UUIDs, New List(Of String)).Cast(Of Object), args)
            Return GetList("Tipo = @Tipo AND EstatusCancelacion = @Estatus AND UUID IN " & inList, args.ToArray())
        End Function

        ''' <summary>Requests of the type and status asked at least Horas hours ago.</summary>
        Public Function GetEntityObjects(Tipo As CLS_FacturasCancelacion_Info.eTipoCancelacion, Estatus As CLS_ComprobanteInfo.eEstatusCancelacion, Horas As Integer) As List(Of CLS_FacturasCancelacion_Info)
            ' A negative Horas is clamped to 0. For example, with Horas = 24 the limit is this
            ' moment one day ago, and only requests made at or before it are returned.
            Return GetList("Tipo = @Tipo AND EstatusCancelacion = @Estatus AND FechaSolicitud <= @Limite",
                           "@Tipo", CInt(Tipo), "@Estatus", CInt(Estatus), "@Limite", Date.Now.AddHours(-Math.Max(Horas, 0)))
        End Function

        ''' <summary>
        ''' Shared filter for requests awaiting an answer to a supplier, restricted to EnProceso.
        ''' The extra text is joined into the WHERE clause verbatim, so callers pass only fixed SQL
        ''' fragments.
        ''' </summary>
        Private Function PorResponder(extra As String) As List(Of CLS_FacturasCancelacion_Info)
            Return GetList("Tipo = @Tipo AND EstatusCancelacion = @Estatus AND " & extra,
                           "@Tipo", CInt(CLS_FacturasCancelacion_Info.eTipoCancelacion.RespuestaPendienteAProveedor), "@Estatus", CInt(CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso))
        End Function

        ''' <summary>Requests to answer whose issuer RFC is still unknown.</summary>
        Public Function GetCancelacionesPorResponderSinRFCEmisorConEstatusEnProceso() As List(Of CLS_FacturasCancelacion_Info)
            ' A NULL or empty RFCEmisor both count as unknown.
            Return PorResponder("(RFCEmisor IS NULL OR RFCEmisor = '')")
        End Function

        ''' <summary>Requests to answer whose issuer's name is still unknown.</summary>
        Public Function GetCancelacionesPorResponderSinEmisor() As List(Of CLS_FacturasCancelacion_Info)
            Return PorResponder("(EmisorRazonSocial IS NULL OR EmisorRazonSocial = '')")
        End Function

        Public Function GetCancelacionesPorResponderSinSerieYFolioConEstatusEnProceso() As List(Of CLS_FacturasCancelacion_Info)
            ' Only FolioNumber is tested for NULL or empty; FolioSerie is not checked.
            Return PorResponder("(FolioNumber IS NULL OR FolioNumber = '')")
        End Function

        ''' <summary>Requests of the type whose CFDI was issued between the dates, not yet cancelled.</summary>
        Public Function GetComprobantesByRangeDate(dInicio As Date, dFinal As Date, tipoComprobante As Integer) As List(Of CLS_FacturasCancelacion_Info)
            ' The end bound is dFinal's date plus one day minus one second, so CFDIs issued at any
            ' time on the last day are included. Rows whose Estatus is NULL are kept explicitly,
            ' because <> alone would drop them.
            Return GetList("Tipo = @Tipo AND FechaEmision BETWEEN @Inicio AND @Final AND (Estatus IS NULL OR Estatus <> 'CANCELADO')",
                           "@Tipo", tipoComprobante, "@Inicio", dInicio.Date, "@Final", dFinal.Date.AddDays(1).AddSeconds(-1))
        End Function

        ''' <summary>When the requests were last checked, as text ("" when never).</summary>
        Public Function GetLastVerify() As String
            ' Reads from the detail table. Nothing is returned when its name is unknown or when no
            ' FechaConsulta_ has been stored.
            Dim detail As String = DetailTableName
            If String.IsNullOrEmpty(detail) Then Return Nothing
            Dim dt As DataTable = DataLayer.Sql.Table(ConnectionString, String.Format("SELECT MAX(FechaConsulta_) FROM [{0}]", detail))
            If dt.Rows.Count = 0 OrElse IsDBNull(dt.Rows(0)(0)) Then Return Nothing
            ' The latest query date, formatted with the current culture.
            Return CDate(dt.Rows(0)(0)).ToString()
        End Function

        ''' <summary>Stores a file (acknowledgement PDF/XML) in a file field of the request.</summary>
        Public Sub SaveFile(Id As Integer, FileName As String, FieldName As String, Data As Byte())
            ' Only the file-name part of FileName is kept, so any directory in it is dropped
            ' before the data is written to the temporary folder.
            Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetFileName(FileName))
            File.WriteAllBytes(path, Data)
            ' Uploads the temporary file as an attachment of the header record ("E") of this
            ' request, under the current user's initials, or "" when there is no user.
            Call New CLS_FileFieldAttachmentBAL With {.ConnectionString = ConnectionString}.UploadFile(New CLS_Book With {.ConnectionString = ConnectionString}.GetBookId(BookName), "E", Id, FieldName,
                If([GLOBAL].gUsuario Is Nothing, String.Empty, [GLOBAL].gUsuario.Iniciales), path)
            ' Then stores the file name in the field itself, so that the field shows which file is
            ' attached.
            Functions.UpdateinBook(BookName, New List(Of CLS_FieldValues) From {New CLS_FieldValues(FieldName, IO.Path.GetFileName(FileName))}, Nothing, Id, ConnectionString)
            ' The temporary copy is removed once the upload and the field update have run.
            File.Delete(path)
        End Sub

        ''' <summary>Writes the file of a file field to the temporary folder; its path, or "" when the field has none.</summary>
        Public Function GetFile(Id As Integer, FieldName As String) As String
            Dim attachments As New CLS_FileFieldAttachmentBAL With {.ConnectionString = ConnectionString}
            Dim bookId As Integer = New CLS_Book With {.ConnectionString = ConnectionString}.GetBookId(BookName)
            ' Nothing or empty data means the field has no file, and "" is returned.
            Dim data As Byte() = attachments.GetFileData(bookId, "E", Id, FieldName)
            If data Is Nothing OrElse data.Length = 0 Then Return String.Empty
            ' Uses the stored attachment name, so an earlier file of the same name in the
            ' temporary folder is overwritten. The caller owns the written file.
            Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), attachments.GetFileName(bookId, "E", Id, FieldName))
            File.WriteAllBytes(path, data)
            Return path
        End Function

        ''' <summary>The SAT cancellation reasons (motivos 01-04).</summary>
        Public Function AyudaMotivoCancelacion() As DataTable
            ' Delegates to the motive help table of CLS_CFDIMotivoCancelacionBAL on the same
            ' connection.
            Return New Business.CLS_CFDIMotivoCancelacionBAL With {.ConnectionString = ConnectionString}.GetSimpleHelpTable()
        End Function

        ''' <summary>The procedure that lists the pending requests of a type (@Tipo, @SoloEnProceso 1/0).</summary>
        Public Sub CreateStoredProcedureCancelacionesPendientes()
            ' An existing procedure is never altered, so changes to the text below reach only
            ' databases that lack the procedure.
            If SqlHelper.StoreProcedureExists(ProcedureCancelacionesPendientes) Then Return
            ' @SoloEnProceso = 0 returns every request of the type, the reverse flag sense of
            ' @Todas in GetCancelacionesPendientes. The EnProceso number and the header table name
            ' from Header() are fixed into the text at creation.
            SqlHelper.ExecuteNonQuery(String.Format(
                "CREATE PROCEDURE {0} @Tipo int, @SoloEnProceso int AS SELECT * FROM {1} WHERE NUM_DOC > 0 AND Tipo = @Tipo AND (@SoloEnProceso = 0 OR EstatusCancelacion = {2}) ORDER BY FechaSolicitud DESC",
                ProcedureCancelacionesPendientes, Header(), CInt(CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso)), ConnectionString)
        End Sub

        ''' <summary>The pending requests report's data source: the procedure, created when missing. Returns its name.</summary>
        Public Shared Function GetOrCreateReportCancelacionesPendientes() As String
            ' Ensures the procedure exists on every call before handing its name to the report.
            Call New CLS_FacturasCancelacion_BAL().CreateStoredProcedureCancelacionesPendientes()
            Return ProcedureCancelacionesPendientes
        End Function

    End Class

End Namespace
