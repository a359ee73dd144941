' Reads supplier cancellation requests from the eFactCancelacion book's header and detail tables.
' The constructor resolves the connection string and both table names once, and every query method
' depends on them. Each DataSet method runs one batch: it stages the matching header rows in #tmp,
' returns them, returns their detail rows, and then links the two tables on NUM_DOC. The list
' methods turn those rows into CLS_FacturasCancelacion_Info objects through the Facturak
' CLS_FacturasCancelacion_DAL and attach each header's details. Two further queries return the
' cancelled UUIDs missing from gMaestraSAT and the CVE_ENC key of one document.
Imports System.Text
Imports LORVAVEX.PROCNASA
Imports System.Data.SqlClient
Imports NS_CLS_BI = LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Imports NS_DBI5L = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports NS_F3L = LORVAVEX.MINETRA.Satelites.Facturak.DataLayer

Namespace DataLayer
Public Class CLS_CancellationRequests_DAL

    Public Const BookName As String = "eFactCancelacion"
    Public HeaderTableName As String
    Public DetailTableName As String
    Public MaestraDAL As NS_DBI5L.CLS_MAESTRA
    Public Property ConnectionString As String

    ''' <summary>
    ''' If the system connection string is empty, the table names stay Nothing, and the DataSet
    ''' methods then throw at their guards.
    ''' </summary>
    Public Sub New()
        If Not String.IsNullOrEmpty([GLOBAL].CONFIG.SystemConnectionString) Then
            Me.ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
            Me.MaestraDAL = New NS_DBI5L.CLS_MAESTRA With {.ConnectionString = ConnectionString}
            Me.HeaderTableName = MaestraDAL.GetHeaderTableName(BookName)
            Me.DetailTableName = MaestraDAL.GetDetailTableName(BookName)
        End If
    End Sub

    ''' <summary>
    ''' Obtiene las solicitudes activas en estatus pendiente de cancelar de los proveedores, parametros VIGENTES
    ''' </summary>
    ''' <returns>System.Data.DataSet</returns>
    Public Function GetSuppliersCancellationRequestsDataSet() As DataSet
        Try
            ' Both names come from the constructor. They are blank when the connection string was
            ' missing, so the batch could not be built.
            If String.IsNullOrWhiteSpace(HeaderTableName) Then
                Throw New Exception(String.Format("No se ha cargado el nombre de la tabla encabezado del book <{0}>", BookName))
            End If
            If String.IsNullOrWhiteSpace(DetailTableName) Then
                Throw New Exception(String.Format("No se ha cargado el nombre de la tabla de detalles del book <{0}>", BookName))
            End If
            Dim sql As New StringBuilder
            ' Header rows with a positive NUM_DOC, Tipo 1 and EstatusCancelacion 6 are staged
            ' once, so the header select and the detail select see the same set.
            sql.AppendLine(String.Format("select * into #tmp from {0} where NUM_DOC > 0 and Tipo = 1 and EstatusCancelacion = 6;", HeaderTableName))
            sql.AppendLine(String.Format("select * from #tmp;"))
            ' The inner join limits details to the staged headers, so every detail NUM_DOC has a
            ' parent in the first result set.
            sql.AppendLine(String.Format("Select det.* from {0} det inner join #tmp  enc on enc.NUM_DOC = det.NUM_DOC;", DetailTableName))
            ' SELECT INTO and DROP return no rows, so Fill receives exactly two result sets:
            ' headers first, details second.
            sql.AppendLine(String.Format("drop table #tmp;"))
            Dim ds As New DataSet("CancellationRequests")
            Using da As New SqlDataAdapter(sql.ToString, ConnectionString)
                da.Fill(ds)
            End Using
            If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
                ' Fill names the result tables Table and Table1. They are renamed so that callers
                ' and the relation can refer to them as Header and Details.
                ds.Tables(0).TableName = "Header"
                ds.Tables(1).TableName = "Details"
                ' Adding the relation also creates a unique constraint on header NUM_DOC and a
                ' foreign key on details, so duplicate header NUM_DOC values make this call throw.
                ds.Relations.Add("Details",
                                 ds.Tables("Header").Columns("NUM_DOC"),
                                 ds.Tables("Details").Columns("NUM_DOC"))
            End If
            Return ds
        Catch ex As Exception
            ' The original exception is kept as the inner exception, with the method name prefixed
            ' to the message.
            Throw New Exception(String.Format("GetSuppliersCancellationRequestsDataSet: {0}", ex.Message), ex)
        End Try
    End Function
    ''' <summary>
    ''' Obtiene las solicitudes activas en estatus pendiente de cancelar de los proveedores, parametros VIGENTES
    ''' </summary>
    ''' <returns>List de Solicutes de cancelacion</returns>
    Public Function GetSuppliersCancellationRequests() As List(Of LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info)
        Try
            ' Reuses the DataSet query. The relation it adds is not used here; details are matched
            ' with a row filter instead.
            Dim dsData As DataSet = GetSuppliersCancellationRequestsDataSet()
            Dim oListItem As New List(Of LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info)
            If dsData IsNot Nothing AndAlso dsData.Tables.Count > 0 Then
                If dsData.Tables(0).Rows.Count > 0 Then
                    Dim dal3 As New NS_F3L.CLS_FacturasCancelacion_DAL
                    ' Yields one list entry per header row, in the order the server returned them.
                    For Each row As DataRow In dsData.Tables(0).Rows
                        Dim item As LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info = dal3.GetEntityObject(row)
                        If item IsNot Nothing Then
                            ' Selects the detail rows whose NUM_DOC equals the item's Id.
                            ' DataTable.Select converts the quoted value to the column's type.
                            Dim filter As String = String.Format("[NUM_DOC] = '{0}'", item.Id)
                            Dim rwdtls As DataRow() = dsData.Tables(1).Select(filter)
                            ' Details is replaced only when at least one detail row matches.
                            ' Otherwise whatever GetEntityObject set is kept.
                            If rwdtls IsNot Nothing AndAlso rwdtls.Length > 0 Then
                                item.Details = New List(Of LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.DetailsInfo)
                                For Each rwItem As DataRow In rwdtls
                                    item.Details.Add(dal3.GetEntityObjectDetails(rwItem))
                                Next
                            End If
                        End If
                        ' The item is added even when GetEntityObject returned Nothing, so the
                        ' list can hold Nothing entries.
                        oListItem.Add(item)
                    Next
                End If
            End If
            ' Returns an empty list, not Nothing, when no header row matches.
            Return oListItem
        Catch ex As Exception
            Throw New Exception(String.Format("GetSuppliersCancellationRequests: {0}", ex.Message), ex)
        End Try
    End Function
    ''' <summary>
    ''' Obtiene las solicitudes de cancelacion de los proveedores sin acuse de solicitud o sin acuse final,
    ''' parametros CANCELADO o VIGENTE
    ''' </summary>
    ''' <returns>System.Data.DataSet</returns>
    Public Function GetSuppliersCancellationRequestsWithoutVouchersDataSet() As DataSet
        Try
            If String.IsNullOrWhiteSpace(HeaderTableName) Then
                Throw New Exception(String.Format("No se ha cargado el nombre de la tabla encabezado del book <{0}>", BookName))
            End If
            If String.IsNullOrWhiteSpace(DetailTableName) Then
                Throw New Exception(String.Format("No se ha cargado el nombre de la tabla de detalles del book <{0}>", BookName))
            End If
            Dim sql As New StringBuilder
            ' Staged set: CANCELADO headers missing either the request acknowledgment or the final
            ' acknowledgment, with NULL counting as empty.
            sql.AppendLine(String.Format("select * into #tmp from {0} where NUM_DOC>0 and Estatus = 'CANCELADO' and (isnull(AcuseCancelacionSolicitud,'') = '' or isnull(AcuseCancelacionFinal,'') = '') ", HeaderTableName))
            ' In T-SQL the INTO on the first SELECT receives the whole UNION ALL result, so #tmp
            ' also holds the VIGENTE rows below.
            sql.AppendLine("union all ")
            ' VIGENTE headers qualify only when the request acknowledgment is missing; the final
            ' acknowledgment is not checked. The two halves cannot share a row because their
            ' Estatus values differ.
            sql.AppendLine(String.Format("select * from {0} where NUM_DOC>0 and Estatus = 'VIGENTE' and isnull(AcuseCancelacionSolicitud,'') = '';", HeaderTableName))
            sql.AppendLine(String.Format("select * from #tmp;"))
            sql.AppendLine(String.Format("Select det.* from {0} det inner join #tmp  enc on enc.NUM_DOC = det.NUM_DOC;", DetailTableName))
            sql.AppendLine(String.Format("drop table #tmp;"))
            Dim ds As New DataSet("CancellationRequests")
            Using da As New SqlDataAdapter(sql.ToString, ConnectionString)
                da.Fill(ds)
            End Using
            If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
                ds.Tables(0).TableName = "Header"
                ds.Tables(1).TableName = "Details"
                ds.Relations.Add("Details",
                                 ds.Tables("Header").Columns("NUM_DOC"),
                                 ds.Tables("Details").Columns("NUM_DOC"))
            End If
            Return ds
        Catch ex As Exception
            Throw New Exception(String.Format("GetSuppliersCancellationRequestsDataSet: {0}", ex.Message), ex)
        End Try
    End Function

    ''' <summary>
    ''' Obtiene las solicitudes de cancelacion de los proveedores sin acuse de solicitud o sin acuse final
    ''' </summary>
    ''' <returns>List de Solicutes de cancelacion</returns>
    Public Function GetSuppliersCancellationRequestsWithoutVouchers() As List(Of LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info)
        Try
            ' Same row-to-object mapping as GetSuppliersCancellationRequests, but fed by the
            ' missing-acknowledgment query.
            Dim dsData As DataSet = GetSuppliersCancellationRequestsWithoutVouchersDataSet()
            Dim oListItem As New List(Of LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info)
            If dsData IsNot Nothing AndAlso dsData.Tables.Count > 0 Then
                If dsData.Tables(0).Rows.Count > 0 Then
                    Dim dal3 As New NS_F3L.CLS_FacturasCancelacion_DAL
                    For Each row As DataRow In dsData.Tables(0).Rows
                        Dim item As LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info = dal3.GetEntityObject(row)
                        If item IsNot Nothing Then
                            Dim filter As String = String.Format("[NUM_DOC] = '{0}'", item.Id)
                            Dim rwdtls As DataRow() = dsData.Tables(1).Select(filter)
                            If rwdtls IsNot Nothing AndAlso rwdtls.Length > 0 Then
                                item.Details = New List(Of LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.DetailsInfo)
                                For Each rwItem As DataRow In rwdtls
                                    item.Details.Add(dal3.GetEntityObjectDetails(rwItem))
                                Next
                            End If
                        End If
                        ' As in the other list method, a Nothing item is still added, so the list
                        ' keeps one entry per header row.
                        oListItem.Add(item)
                    Next
                End If
            End If
            Return oListItem
        Catch ex As Exception
            Throw New Exception(String.Format("GetSuppliersCancellationRequests: {0}", ex.Message), ex)
        End Try
    End Function

    ''' <summary>
    ''' Obtiene los uuids que son cancelados por proveedor y no existen en la auditoria de facturas de AuditaNET
    ''' </summary>
    Public Function GetUuidsNonExistingInAuditaNet() As List(Of String)
        Try
            ' Only the header table is needed here, so only its name is checked.
            If String.IsNullOrWhiteSpace(HeaderTableName) Then Throw New Exception("No se encontró la tabla encabezado del book eFactCancelacion.")
            Dim oSql As New System.Text.StringBuilder
            oSql.AppendLine("select uuid ")
            ' Left join against gMaestraSAT. A cancellation UUID with no matching UUIDSAT gets
            ' NULL there, and the isnull test below keeps that row.
            oSql.AppendLine(String.Format("from {0} canc left join gMaestraSAT gma on canc.UUID = gma.UUIDSAT ", HeaderTableName))
            ' Uses the same filter as the pending-request query (Tipo 1, EstatusCancelacion 6).
            ' GROUP BY returns each UUID once, even when several documents share it.
            oSql.AppendLine("where canc.NUM_DOC>0 and canc.Tipo = 1 and canc.EstatusCancelacion = 6 and isnull(gma.UUIDSAT,'')='' group by canc.uuid;")
            Dim dtBK As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(oSql.ToString, ConnectionString)
            Dim lstString As New List(Of String)
            If dtBK IsNot Nothing AndAlso dtBK.Rows.Count > 0 Then
                For Each itemRow As DataRow In dtBK.Rows
                    ' Blank or whitespace UUIDs are skipped. The value added is the raw string,
                    ' neither trimmed nor upper-cased.
                    If Not String.IsNullOrWhiteSpace(itemRow("uuid").ToString.Trim.ToUpper()) Then
                        lstString.Add(itemRow("uuid").ToString())
                    End If
                Next
            End If
            Return lstString
        Catch ex As Exception
            Throw New Exception(String.Format("GetUuidsNonExistingInAuditaNet: {0}", ex.Message), ex)
        End Try

    End Function

    ''' <summary>
    ''' Obtiene la clave del encabezado para una Solicitud de Cancelacion
    ''' </summary>
    ''' <returns>Integer ID o 0</returns>
    Public Function GetCveEnc(num_doc As Integer) As Integer
        Dim strSQL As New StringBuilder
        ' NUM_DOC is an Integer, so it is formatted straight into the SQL. TOP 1 keeps a single
        ' value if several rows share that NUM_DOC.
        strSQL.AppendLine(String.Format("select top 1 CVE_ENC from {0} where NUM_DOC = {1};", HeaderTableName, num_doc))
        Dim val As Object = PROCNASA.DataAccess.SqlHelper.ExecuteScalar(strSQL.ToString, ConnectionString)
        ' Nothing, DBNull or a non-numeric scalar all yield 0, so 0 means no key was found.
        ' Exceptions from the query propagate without being wrapped.
        If val IsNot Nothing AndAlso Not IsDBNull(val) And IsNumeric(val) Then
            Return Convert.ToInt32(val)
        Else
            Return 0
        End If
    End Function

End Class
End Namespace
