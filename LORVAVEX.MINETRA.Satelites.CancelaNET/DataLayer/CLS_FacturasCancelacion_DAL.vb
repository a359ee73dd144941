' Reads and writes invoice-cancellation records kept in a book made of a header table and a detail
' table in SQL Server. Writes turn an entity and its detail items into lists of CLS_FieldValues
' and hand them, with BookName and ConnectionString, to Functions.InsertinBook or
' Functions.UpdateinBook. Reads query HeaderTableName and DetailTableName and rebuild entities by
' matching column names to property names through reflection. Headers and details are linked
' through the NUM_DOC column, either with one detail query per header or with a single batch that
' fills a DataSet. Every header query asks for NUM_DOC > 0.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Data.SqlClient
Imports System.Text
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects.CLS_Facturas_Cancelacion_Info
Imports System.Reflection

Namespace DataLayer

    ''' <summary>
    ''' The Overloads members below take CLS_Facturas_Cancelacion_Info from this project's
    ''' EntityObjects and sit beside any same-named members of the Facturak base class.
    ''' </summary>
    Public Class CLS_FacturasCancelacion_DAL
        Inherits LORVAVEX.MINETRA.Satelites.Facturak.DataLayer.CLS_FacturasCancelacion_DAL

        ''' <summary>
        ''' Builds the header field list and, when Details has items, one field list per detail in
        ''' the same order, then returns whatever integer InsertinBook gives back. A null or empty
        ''' Details leaves detValues as Nothing, so no detail rows are passed to the book call.
        ''' </summary>
        Public Overloads Function Insert(ByVal EntityObject As CLS_Facturas_Cancelacion_Info) As Integer
            Try
                If Not EntityObject Is Nothing Then
                    Dim detValues As List(Of List(Of CLS_FieldValues)) = Nothing
                    Dim detValue As List(Of CLS_FieldValues) = Nothing
                    Dim detailInfo As CLS_Facturas_Cancelacion_Info.DetailsInfo = Nothing
                    'obtengo los valores para los detalles
                    If Not EntityObject.Details Is Nothing AndAlso EntityObject.Details.Count > 0 Then
                        detValues = New List(Of List(Of CLS_FieldValues))
                        For Each detailInfo In EntityObject.Details
                            detValue = GetFieldValues(detailInfo)
                            detValues.Add(detValue)
                        Next
                    End If
                    Dim headValues As List(Of CLS_FieldValues) = GetFieldValues(EntityObject)
                    Dim lngId As Integer = Functions.InsertinBook(BookName, headValues, detValues, ConnectionString)
                    Return lngId
                Else
                    ' A null entity raises here. The Catch below turns this, like any other
                    ' failure, into the prefixed message.
                    Throw New Exception("No se recibió el parámetro correcto")
                End If
            Catch ex As Exception
                ' Every failure is written to the console and rethrown as a plain Exception
                ' carrying only the "Insert:" prefix and the original message, with no inner
                ' exception attached.
                Dim msg As String = String.Format("Insert: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Same conversion as Insert, but EntityObject.Id is also passed so that UpdateinBook is
        ''' pointed at an existing document. With a null or empty Details, Nothing is sent in place
        ''' of detail values.
        ''' </summary>
        Public Overloads Function Update(ByVal EntityObject As CLS_Facturas_Cancelacion_Info) As Integer
            Try
                If Not EntityObject Is Nothing Then
                    Dim detValues As List(Of List(Of CLS_FieldValues)) = Nothing
                    Dim detValue As List(Of CLS_FieldValues) = Nothing
                    Dim detailInfo As CLS_Facturas_Cancelacion_Info.DetailsInfo = Nothing
                    'obtengo los valores para los detalles
                    If Not EntityObject.Details Is Nothing AndAlso EntityObject.Details.Count > 0 Then
                        detValues = New List(Of List(Of CLS_FieldValues))
                        For Each detailInfo In EntityObject.Details
                            detValue = GetFieldValues(detailInfo)
                            detValues.Add(detValue)
                        Next
                    End If
                    Dim headValues As List(Of CLS_FieldValues) = GetFieldValues(EntityObject)
                    Dim lngId As Integer = Functions.UpdateinBook(BookName, headValues, detValues, EntityObject.Id, ConnectionString)
                    Return lngId
                Else
                    Throw New Exception("No se recibió el parámetro correcto")
                End If
            Catch ex As Exception
                ' Uses the same "Update:" prefix as UpdateEstatusCancelacion, so the message alone
                ' does not show which of the two methods failed.
                Dim msg As String = String.Format("Update: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Looks up the header row for a UUID, maps it, then loads its details by the NUM_DOC value
        ''' that GetEntityObject placed in Id. It returns Nothing when no header matches. When no
        ''' detail rows exist, Details is left unassigned rather than set to an empty list.
        ''' </summary>
        Public Overloads Function GetCancelacionInfo(UUID As String) As CLS_Facturas_Cancelacion_Info
            Try
                If String.IsNullOrEmpty(HeaderTableName) = False Then
                    ' The query has no ORDER BY. If several rows share the UUID, the server
                    ' decides which one is returned.
                    Dim sbSql As String = String.Format("Select top 1 * from {0} where NUM_DOC > 0 and UUID = @UUID", HeaderTableName)
                    Dim dtHeader As New DataTable()
                    Using daHeader As New SqlDataAdapter(sbSql, ConnectionString)
                        ' A null UUID is sent as an empty string, so the search compares against
                        ' '' instead of SQL NULL.
                        daHeader.SelectCommand.Parameters.AddWithValue("@UUID", If(UUID, String.Empty))
                        daHeader.Fill(dtHeader)
                    End Using

                    If dtHeader IsNot Nothing AndAlso dtHeader.Rows.Count > 0 Then
                        Dim EntityObject As CLS_Facturas_Cancelacion_Info = GetEntityObject(dtHeader.Rows(0))
                        If EntityObject IsNot Nothing Then
                            Dim sbSqlDetails As String = String.Format("select * from {0} where NUM_DOC = {1}", DetailTableName, EntityObject.Id)
                            Dim dtDetails As DataTable = SqlHelper.ExecuteDatatable(sbSqlDetails, ConnectionString)
                            If Not dtDetails Is Nothing AndAlso dtDetails.Rows.Count > 0 Then
                                EntityObject.Details = New List(Of CLS_Facturas_Cancelacion_Info.DetailsInfo)
                                For Each rowDetails As DataRow In dtDetails.Rows
                                    EntityObject.Details.Add(GetEntityObjectDetails(rowDetails))
                                Next
                            End If
                        End If
                        Return EntityObject
                    Else
                        Return Nothing
                    End If
                Else
                    ' A blank header table name ends up in the Catch, which adds the
                    ' "GetCancelacionInfo:" prefix.
                    Throw New Exception(String.Format("No se ha cargado el nombre de la tabla encabezado del book <{0}>", BookName))
                End If
            Catch ex As Exception
                Throw New Exception(String.Format("GetCancelacionInfo: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Sets Id from NUM_DOC first, then, for each public property whose name matches a column
        ''' holding a non-DBNull value, converts that value with CTypeDynamic to the property type
        ''' and assigns it. For example, a row with NUM_DOC = 15, a UUID value and an extra unmapped
        ''' column gives Id 15 and UUID set, and the extra column is ignored. A column literally
        ''' named Id would overwrite the NUM_DOC value, because the loop runs afterwards. A failed
        ''' conversion, or a matching property without a setter, throws and aborts the whole
        ''' mapping.
        ''' </summary>
        Public Overloads Function GetEntityObject(EntityRow As DataRow) As CLS_Facturas_Cancelacion_Info
            Try
                If Not EntityRow Is Nothing Then
                    Dim FieldVal As Object = Nothing
                    Dim entityobject As New CLS_Facturas_Cancelacion_Info
                    Dim Inforperties As PropertyInfo() = entityobject.GetType().GetProperties()
                    'id del documento
                    If EntityRow.Table.Columns.Contains("NUM_DOC") AndAlso Not IsDBNull(EntityRow.Item("NUM_DOC")) Then
                        entityobject.Id = CInt(EntityRow.Item("NUM_DOC"))
                    End If

                    ' Properties with no matching column, or with a DBNull value, keep whatever
                    ' value the new instance starts with.
                    For Each infoprop As System.Reflection.PropertyInfo In Inforperties
                        If EntityRow.Table.Columns.Contains(infoprop.Name) AndAlso Not IsDBNull(EntityRow.Item(infoprop.Name)) Then
                            FieldVal = CTypeDynamic(EntityRow.Item(infoprop.Name), infoprop.PropertyType)
                            infoprop.SetValue(entityobject, FieldVal, Nothing)
                        End If
                    Next

                    Return entityobject
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                Throw New Exception(String.Format("GetEntityObject: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Works like GetEntityObject for detail rows, except that Id comes from the idDet column.
        ''' Failures are reported with the same "GetEntityObject:" prefix as the header mapper.
        ''' </summary>
        Public Overloads Function GetEntityObjectDetails(EntityRow As DataRow) As CLS_Facturas_Cancelacion_Info.DetailsInfo
            Try
                If Not EntityRow Is Nothing Then
                    Dim FieldVal As Object = Nothing
                    Dim entityobject As New CLS_Facturas_Cancelacion_Info.DetailsInfo
                    Dim Inforperties As System.Reflection.PropertyInfo() = entityobject.GetType().GetProperties()
                    'id del documento
                    If EntityRow.Table.Columns.Contains("idDet") AndAlso Not IsDBNull(EntityRow.Item("idDet")) Then
                        entityobject.Id = CInt(EntityRow.Item("idDet"))
                    End If

                    For Each infoprop As System.Reflection.PropertyInfo In Inforperties
                        If EntityRow.Table.Columns.Contains(infoprop.Name) AndAlso Not IsDBNull(EntityRow.Item(infoprop.Name)) Then
                            FieldVal = CTypeDynamic(EntityRow.Item(infoprop.Name), infoprop.PropertyType)
                            infoprop.SetValue(entityobject, FieldVal, Nothing)
                        End If
                    Next

                    Return entityobject
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                Throw New Exception(String.Format("GetEntityObject: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Writes only the cancellation status fields of one header. The document is identified by
        ''' Id when it is positive, otherwise by UUID. When the Id is found through the UUID, it is
        ''' written back into the caller's object.
        ''' </summary>
        Public Function UpdateEstatusCancelacion(CancelacionInfo As CLS_Facturas_Cancelacion_Info) As Integer
            Try
                If CancelacionInfo IsNot Nothing Then
                    If CancelacionInfo.Id <= 0 AndAlso String.IsNullOrWhiteSpace(CancelacionInfo.UUID) Then
                        Throw New Exception("No se recibieron los parámetros correctos. Se requiere el Id o el UUID")
                    Else
                        If CancelacionInfo.Id <= 0 AndAlso Not String.IsNullOrWhiteSpace(CancelacionInfo.UUID) Then
                            ' The UUID value is bound as a parameter. Only the table name is
                            ' formatted into the text.
                            Dim consultaId As String = String.Format("select top 1 NUM_DOC from {0} where NUM_DOC>0 and {1} = @UUID", HeaderTableName, "UUID")
                            Using cnnConsulta As New SqlConnection(ConnectionString)
                                Using cmdConsulta As New SqlCommand(consultaId, cnnConsulta)
                                    cmdConsulta.Parameters.AddWithValue("@UUID", CancelacionInfo.UUID)
                                    cnnConsulta.Open()
                                    ' ExecuteScalar returns Nothing when no row matches, and
                                    ' CInt(Nothing) is 0. That leaves Id at 0, so the update below
                                    ' is skipped and the function ends without an explicit Return,
                                    ' which yields 0.
                                    CancelacionInfo.Id = CInt(cmdConsulta.ExecuteScalar())
                                End Using
                            End Using
                        End If

                        If CancelacionInfo.Id > 0 Then
                            Dim headValues As New List(Of CLS_FieldValues)
                            ' FechaVal is the lowest value the SQL Server datetime type accepts.
                            Dim FechaVal As New Date(1753, 1, 1)
                            With CancelacionInfo
                                ' The status goes in as its string form tagged ftInt, while the
                                ' two text fields below use the constructor that takes no field
                                ' type.
                                headValues.Add(New CLS_FieldValues("EstatusCancelacion", CStr(.EstatusCancelacion), LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftInt))
                                'fecha de cancelacion
                                If .FechaCancelacion >= FechaVal Then
                                    headValues.Add(New CLS_FieldValues("FechaCancelacion", CStr(.FechaCancelacion.Value), LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftDate))
                                End If
                                headValues.Add(New CLS_FieldValues("MotivoCancelacion", .MotivoCancelacion))
                                headValues.Add(New CLS_FieldValues("Estatus", .Estatus))
                            End With
                            ' Nothing is passed for details, as in Update when the entity has no
                            ' detail items.
                            Dim lngId As Integer = Functions.UpdateinBook(BookName, headValues, Nothing, CancelacionInfo.Id, ConnectionString)
                            Return lngId
                        End If
                    End If
                Else
                    Throw New Exception("No se recibió el parámetro correcto")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("Update: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function


        ''' <summary>
        ''' Returns headers for the company's RFC within whole days from dInicio through dFinal by
        ''' FechaEmision, leaving out EstatusCancelacion 6. Each header gets its details through a
        ''' separate query. It returns Nothing, not an empty list, when no header matches.
        ''' </summary>
        Public Function GetComprobantesByRangeDate(dInicio As Date, dFinal As Date, tipoComprobante As Integer) As List(Of CLS_Facturas_Cancelacion_Info)
            Try
                If String.IsNullOrEmpty(HeaderTableName) = False Then
                    Dim oCompaniaBal As New CLS_CompaniaBAL
                    Dim EmisorReceptorInfo As CLS_CompaniaInfo = oCompaniaBal.GetCompaniaInfo
                    ' tipoComprobante 0 filters on RFCEmisor, and any other value filters on
                    ' RFCReceptor. The RFC comes from CLS_CompaniaBAL.GetCompaniaInfo.
                    Dim campoRecuperar As String = String.Format("{0}='{1}'", IIf(tipoComprobante = 0, "RFCEmisor", "RFCReceptor"), EmisorReceptorInfo.Rfc)

                    Dim NotShowCanceledStatus As Integer = 6
                    ' The bounds are the start day at 00:00:00 and the end day at 23:59:59, so
                    ' both days are covered in full by the inclusive BETWEEN.
                    Dim cadSql As String = String.Format("Select * from {0} 
                        where NUM_DOC > 0 
                        AND EstatusCancelacion <> {1} 
                        AND {2} 
                        AND {3} 
                        BETWEEN '{4}' and  '{5}'", HeaderTableName, NotShowCanceledStatus, campoRecuperar, "FechaEmision", dInicio.ToString("yyyy-MM-dd 00:00:00"), dFinal.ToString("yyyy-MM-dd 23:59:59"))
                    Dim dtCancelaciones As DataTable = SqlHelper.ExecuteDatatable(cadSql, ConnectionString)
                    If dtCancelaciones IsNot Nothing AndAlso dtCancelaciones.Rows.Count > 0 Then
                        Dim lstCancelaciones As New List(Of CLS_Facturas_Cancelacion_Info)
                        For Each rowCancelacion As DataRow In dtCancelaciones.Rows
                            Dim oCancelacion As CLS_Facturas_Cancelacion_Info = GetEntityObject(rowCancelacion)
                            If Not oCancelacion Is Nothing Then
                                ' This runs one round trip per header row. For example, 50 headers
                                ' mean 51 queries in total.
                                Dim sbSqlDetails As String = String.Format("select * from {0} where NUM_DOC = {1}", DetailTableName, oCancelacion.Id)
                                Dim dtDetails As DataTable = SqlHelper.ExecuteDatatable(sbSqlDetails, ConnectionString)
                                If Not dtDetails Is Nothing AndAlso dtDetails.Rows.Count > 0 Then
                                    oCancelacion.Details = New List(Of CLS_Facturas_Cancelacion_Info.DetailsInfo)
                                    For Each rowDetails As DataRow In dtDetails.Rows
                                        oCancelacion.Details.Add(GetEntityObjectDetails(rowDetails))
                                    Next
                                End If
                            End If
                            lstCancelaciones.Add(oCancelacion)
                        Next
                        Return lstCancelaciones
                    Else
                        Return Nothing
                    End If
                Else
                    Throw New Exception(String.Format("No se ha cargado el nombre de la tabla encabezado del book <{0}>", BookName))
                End If
            Catch ex As Exception
                Throw New Exception(String.Format("GetComprobantesByRangeDate: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Same company and status filter as GetComprobantesByRangeDate, but the caller chooses the
        ''' date column, and headers plus details arrive in one batch. It returns an empty list, not
        ''' Nothing, when nothing matches. Both table names must be non-blank.
        ''' </summary>
        Public Function GetCancellationRequestsByRangeDate(
                dInicio As Date,
                dFinal As Date,
                filterDateColumn As String,
                tipoComprobante As Integer
            ) As List(Of CLS_Facturas_Cancelacion_Info)
            Dim CancellationRequests As New List(Of CLS_Facturas_Cancelacion_Info)

            Try
                If String.IsNullOrWhiteSpace(HeaderTableName) Then
                    Throw New Exception(String.Format("No se ha cargado el nombre de la tabla encabezado del book <{0}>",
                        BookName))
                End If

                If String.IsNullOrWhiteSpace(DetailTableName) Then
                    Throw New Exception(String.Format("No se ha cargado el nombre de la tabla de detalles del book <{0}>",
                        BookName))
                End If

                Dim bal As New CLS_CompaniaBAL()
                Dim emisorReceptorInfo As CLS_CompaniaInfo = bal.GetCompaniaInfo()
                Dim campoRecuperar As String = String.Format("{0}='{1}'",
                    IIf(tipoComprobante = 0, "RFCEmisor", "RFCReceptor"),
                    emisorReceptorInfo.Rfc)
                Dim CanceladoSAT As Integer = 6

                ' The caller's column name is bracket-quoted before it is placed in the SQL for
                ' both the filter and the ORDER BY.
                Dim dateColumn As String = QuoteColumnName(filterDateColumn)

                ' #tmp is a session temporary table, so the whole batch must run on the single
                ' connection that Fill opens. It yields two result sets: headers by the chosen
                ' date column descending, then their details by FechaConsulta_ descending. The
                ' final DROP removes #tmp before the connection closes.
                Dim sqlCommand As String = String.Format("
                SELECT * INTO #tmp FROM {0} 
                WHERE NUM_DOC > 0 
                AND {1}
                AND EstatusCancelacion <> {2}
                AND {3} 
                BETWEEN '{4}' AND '{5}';

                SELECT * FROM #tmp
                ORDER BY {6} DESC;

                SELECT DET.* FROM {7} DET 
                INNER JOIN #tmp ENC ON ENC.NUM_DOC = DET.NUM_DOC
                ORDER BY DET.FechaConsulta_ DESC;
                
                DROP TABLE #tmp;",
                    HeaderTableName, campoRecuperar, CanceladoSAT, dateColumn,
                    dInicio.ToString("yyyy-MM-dd 00:00:00"), dFinal.ToString("yyyy-MM-dd 23:59:59"),
                    dateColumn, DetailTableName)

                Dim dtCancellationRequests As New DataSet("CancellationRequests")

                Using da As New SqlDataAdapter(sqlCommand.ToString, ConnectionString)
                    da.Fill(dtCancellationRequests)
                End Using

                'Supplier Invoices
                If dtCancellationRequests IsNot Nothing AndAlso dtCancellationRequests.Tables.Count > 0 Then
                    ' Fill names the tables after the DataSet's default names, so they are renamed
                    ' by position: the first result set is the headers and the second is the
                    ' details.
                    dtCancellationRequests.Tables(0).TableName = "Header"
                    dtCancellationRequests.Tables(1).TableName = "Details"

                    ' By default, adding the relation also creates constraints. NUM_DOC must be
                    ' unique among the headers, and every detail NUM_DOC must match a header,
                    ' otherwise Add throws.
                    dtCancellationRequests.Relations.Add(
                        "Details",
                        dtCancellationRequests.Tables("Header").Columns("NUM_DOC"),
                        dtCancellationRequests.Tables("Details").Columns("NUM_DOC")
                    )
                End If

                For Each rowCancellation As DataRow In dtCancellationRequests.Tables(0).Rows
                    Dim cancellationInfo As CLS_Facturas_Cancelacion_Info = GetEntityObject(rowCancellation)

                    If cancellationInfo IsNot Nothing Then
                        ' The details for each header are picked in memory from the second table
                        ' instead of being queried again.
                        Dim cancellationDetailRows As DataRow() = dtCancellationRequests.Tables(1).Select(
                                String.Format("NUM_DOC = {0}", cancellationInfo.Id)
                            )

                        If cancellationDetailRows IsNot Nothing AndAlso cancellationDetailRows.Count > 0 Then
                            cancellationInfo.Details = New List(Of CLS_Facturas_Cancelacion_Info.DetailsInfo)

                            For Each rowCanDetails As DataRow In cancellationDetailRows
                                cancellationInfo.Details.Add(GetEntityObjectDetails(rowCanDetails))
                            Next
                        End If
                    End If

                    ' The list keeps the header order returned by the query, newest date first.
                    CancellationRequests.Add(cancellationInfo)
                Next

                Return CancellationRequests
            Catch ex As Exception
                ' Unlike most methods here, the original exception is kept as the inner exception.
                Throw New Exception(String.Format("GetCancellationRequestsByRangeDate: {0}", ex.Message), ex)
            End Try
        End Function

        ''' <summary>
        ''' Wraps a name in brackets and doubles any closing bracket. For example, Fecha]X becomes
        ''' [Fecha]]X], and a null name becomes [].
        ''' </summary>
        Private Shared Function QuoteColumnName(columnName As String) As String
            Return "[" & If(columnName, String.Empty).Replace("]", "]]") & "]"
        End Function

        ''' <summary>
        ''' Returns the raw header rows with Estatus 'CANCELADO', Tipo 1 and no final
        ''' acknowledgement, where a NULL or empty AcuseCancelacionFinal both count as missing. No
        ''' entity mapping or detail loading is done.
        ''' </summary>
        Public Function GetComprobantesSinAcuse() As DataTable
            Try
                If Not String.IsNullOrEmpty(HeaderTableName) Then
                    Dim oCompaniaBal As New CLS_CompaniaBAL
                    Dim _
                        cadSql As String =
                            String.Format(
                                "Select * from {0} where NUM_DOC>0 AND Estatus = 'CANCELADO' AND Tipo = 1 AND (AcuseCancelacionFinal is null or AcuseCancelacionFinal = '');",
                                HeaderTableName)
                    Dim oDtFacturas As DataTable = Nothing
                    oDtFacturas = SqlHelper.ExecuteDatatable(cadSql, ConnectionString)
                    Return oDtFacturas
                Else
                    Throw New Exception(String.Format("No se ha cargado el nombre de la tabla encabezado del book <{0}>",
                                                      BookName))
                End If
            Catch ex As Exception
                Throw New Exception(String.Format("GetComprobantesSinAcuse: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Stores the two acknowledgement file paths on document id through UpdateinBook and
        ''' returns its integer result. Both fields are sent on every call, whatever values they
        ''' hold.
        ''' </summary>
        Public Function SaveVouchers(id As Integer, request_voucher_path As String, cancellation_voucher_path As String) _
            As Integer
            Try
                Dim lstFieldValues As New List(Of CLS_FieldValues)
                lstFieldValues.Add(New CLS_FieldValues("AcuseCancelacionSolicitud", request_voucher_path))
                lstFieldValues.Add(New CLS_FieldValues("AcuseCancelacionFinal", cancellation_voucher_path))
                Return Functions.UpdateinBook(BookName, lstFieldValues, Nothing, id, ConnectionString)
            Catch ex As Exception
                Throw New Exception(String.Format("SaveVouchers: {0}", ex.Message), ex)
            End Try
        End Function

        ''' <summary>
        ''' Maps the header and details from GetSupplierCancellationRequestDataSet using the
        ''' Facturak entity types and the Facturak DAL's mappers instead of this class's. It returns
        ''' Nothing when no header row came back.
        ''' </summary>
        Public Function GetSupplierCancellationRequest(uuid As String) _
            As LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info
            Try
                Dim infoDs As DataSet = GetSupplierCancellationRequestDataSet(uuid)

                If Not infoDs Is Nothing AndAlso infoDs.Tables.Count > 0 AndAlso infoDs.Tables(0).Rows.Count > 0 Then
                    Dim supplierDal As New MINETRA.Satelites.Facturak.DataLayer.CLS_FacturasCancelacion_DAL()

                    For Each row As DataRow In infoDs.Tables(0).Rows
                        Dim info As LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info _
                                = supplierDal.GetEntityObject(row)

                        ' Details are picked from the second table by the header Id, the same link
                        ' the DataSet relation uses.
                        Dim detailRows() As DataRow = infoDs.Tables(1).Select(String.Format("[NUM_DOC] = '{0}'",
                                    info.Id))

                        If Not detailRows Is Nothing AndAlso detailRows.Length > 0 Then
                            info.Details = New List(Of MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.DetailsInfo)

                            For Each detailRow As DataRow In detailRows
                                info.Details.Add(supplierDal.GetEntityObjectDetails(detailRow))
                            Next
                        End If

                        ' Returning inside the loop hands back the first header row. The query
                        ' already limits the result to at most one row.
                        Return info
                    Next
                End If

                Return Nothing
            Catch ex As Exception
                Throw New Exception(String.Format(
                "GetSupplierCancellationRequest: {0}", ex.Message), ex)
            End Try
        End Function

        ''' <summary>
        ''' Fetches at most one header with Tipo 1, EstatusCancelacion 6 and the given UUID,
        ''' together with its details, in a single parameterized batch through a session temporary
        ''' table. A null uuid is sent as an empty string. Both table names must be non-blank.
        ''' </summary>
        Public Function GetSupplierCancellationRequestDataSet(uuid As String) As DataSet
            Try
                If String.IsNullOrWhiteSpace(HeaderTableName) Then
                    Throw New Exception(String.Format("No se ha cargado el nombre de la tabla encabezado del book <{0}>",
                        BookName))
                End If

                If String.IsNullOrWhiteSpace(DetailTableName) Then
                    Throw New Exception(String.Format("No se ha cargado el nombre de la tabla de detalles del book <{0}>",
                        BookName))
                End If

                Dim strSql As New StringBuilder()
                strSql.AppendLine(String.Format("select top 1 * into #tmp from {0} where NUM_DOC > 0 and Tipo = 1 and EstatusCancelacion = 6 and UUID = @UUID;",
                    HeaderTableName))

                strSql.AppendLine("select * from #tmp;")
                ' Joining on #tmp limits the details to the single header chosen above.
                strSql.AppendLine(String.Format("Select det.* from {0} det inner join #tmp  enc on enc.NUM_DOC = det.NUM_DOC;",
                    DetailTableName))
                strSql.AppendLine("drop table #tmp;")

                Dim infoDs As New DataSet("CancellationRequests")

                Using da As New SqlDataAdapter(strSql.ToString(), ConnectionString)
                    da.SelectCommand.Parameters.AddWithValue("@UUID", If(uuid, String.Empty))
                    da.Fill(infoDs)
                End Using

                ' The two result sets are renamed Header and Details by position and linked by
                ' NUM_DOC. The relation's default constraints require every detail row to match
                ' the header.
                If Not infoDs Is Nothing AndAlso infoDs.Tables.Count > 0 Then
                    infoDs.Tables(0).TableName = "Header"
                    infoDs.Tables(1).TableName = "Details"

                    infoDs.Relations.Add("Details",
                        infoDs.Tables("Header").Columns("NUM_DOC"), infoDs.Tables("Details").Columns("NUM_DOC"))
                End If

                Return infoDs
            Catch ex As Exception
                Throw New Exception(String.Format("GetSupplierCancellationRequestDataSet: {0}", ex.Message), ex)
            End Try
        End Function

    End Class

End Namespace
