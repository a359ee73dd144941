Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects.Complementos.Pagos
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports GDAL = LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer.CLS_gMaestraDAL

Namespace Core.BusinessLayer

    ''' <summary>
    ''' AuditaNET's master of received and issued CFDIs (book gMaestraSAT). Inherits Guardata's
    ''' queries (XML, acknowledgement, lookups by UUID) through CLS_gMaestraSAT_DAL, and adds the
    ''' month view that gathers AuditaNET's and Guardata's CFDIs with their payments and credit
    ''' notes in temporary tables of one open connection (#Maestra, #Pagos, #NotasCredito).
    ''' </summary>
    Public Class CLS_gMaestraSAT_BAL
        Inherits CLS_gMaestraBAL

        ''' <summary>
        ''' Runs the base constructor first, then points gMaestraDAL at CLS_gMaestraSAT_DAL. From
        ''' then on, Fields, GetTableName and every query in this class resolve against gMaestraSAT.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            gMaestraDAL = New CLS_gMaestraSAT_DAL()
        End Sub

        ''' <summary>
        ''' Reads the column names from gMaestraDAL on each access, so it always matches the DAL
        ''' assigned in the constructor.
        ''' </summary>
        Private ReadOnly Property Fields As CLS_gMaestraInfo.FieldNames
            Get
                Return gMaestraDAL.Fields
            End Get
        End Property

        ''' <summary>Physical table of a book on this BAL's connection, or "" when the book doesn't exist.</summary>
        Private Function TableOf(BookName As String) As String
            ' Builds a fresh CLS_MAESTRA on this BAL's ConnectionString for each lookup. Every
            ' caller here treats an empty result as "book not installed" and skips its work
            ' instead of failing.
            Return New CLS_MAESTRA() With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
        End Function

#Region "Book"

        Public Function GetBookStructure(AssemblyName As String) As CLS_BookStructure
            ' Each entry is "Name|TYPE|size", and the size only matters for TEXTO. For example,
            ' "UUIDSAT|TEXTO|50" gives a 50-character text field, while FECHA, NUMERO, SINO and
            ' MEMO entries carry 0.
            Return CLS_BookStructureBuilder.Build(AssemblyName, CLS_gMaestraSAT_DAL.BookNameSAT, "Maestra de CFDI emitidos y recibidos (SAT).", "3.3.0.2",
                "UUIDSAT|TEXTO|50", "SerieSAT|TEXTO|25", "FolioSAT|TEXTO|40", "RFCEmisorSAT|TEXTO|15", "RazonSocialEmisorSAT|TEXTO|254",
                "RFCReceptorSAT|TEXTO|15", "RazonSocialReceptorSAT|TEXTO|254", "OrigenSAT|TEXTO|50", "TipoComprobanteSAT|TEXTO|20",
                "FechaFacturacionSAT|FECHA|0", "FechaTimbradoSAT|FECHA|0", "FechaCancelacionSAT|FECHA|0", "FechaCambioEstatusSAT|FECHA|0",
                "FormaDePagoSAT|TEXTO|50", "MetodoDePagoSAT|TEXTO|50", "MonedaSAT|TEXTO|10", "TipoCambioSAT|NUMERO|0",
                "SubtotalSAT|NUMERO|0", "DescuentoSAT|NUMERO|0", "IvaSAT|NUMERO|0", "TotalSAT|NUMERO|0", "AnioSAT|NUMERO|0", "MesSAT|TEXTO|20",
                "VersionSAT|TEXTO|10", "CanceladoSAT|SINO|0", "EstatusSAT|TEXTO|50", "InformacionSAT|TEXTO|250",
                "XMLSAT|MEMO|0", "AcuseCanceladoSAT|MEMO|0", "AgrupacionIdSAT|NUMERO|0", "IdPDFSAT|NUMERO|0",
                "ISHImporteSAT|NUMERO|0", "ISHPorcentajeSAT|NUMERO|0", "IsValidSAT|SINO|0")
        End Function

        ''' <summary>Adds to an existing gMaestraSAT the columns that later versions read, when they are missing.</summary>
        Public Sub AltergMaestra()
            Dim table As String = TableOf(CLS_gMaestraSAT_DAL.BookNameSAT)
            ' When the book has not been created, there is nothing to alter, so the method returns
            ' without touching the database.
            If String.IsNullOrEmpty(table) Then Return
            AddMissingColumns(ConnectionString, table, "AcuseCanceladoSAT nvarchar(max)", "EstatusSAT nvarchar(50)",
                              "FechaCambioEstatusSAT datetime", "InformacionSAT nvarchar(250)")
        End Sub

        ''' <summary>Runs "ALTER TABLE ADD" for each "Column type" the table lacks.</summary>
        Friend Shared Sub AddMissingColumns(ConnectionString As String, Table As String, ParamArray Columns As String())
            ' Guardata's DAL runs inside the table check's transaction when one is open, where the book was just created.
            Dim dal As New GDAL With {.ConnectionString = ConnectionString}
            ' For each definition, the text before the first space is the column name. For
            ' example, "EstatusSAT nvarchar(50)" checks @c = "EstatusSAT".
            For Each definition As String In Columns
                ' The IF NOT EXISTS guard makes repeated runs harmless: a column that is already
                ' present is left alone. The table and definition are written into the text
                ' because ALTER TABLE cannot take them as parameters. TABLE_NAME is compared with
                ' Table exactly as given, so Table is expected to be the bare name that TableOf
                ' returns.
                dal.ExecuteNonQuery("IF NOT EXISTS (select COLUMN_NAME from INFORMATION_SCHEMA.COLUMNS where TABLE_NAME = @t and COLUMN_NAME = @c) " &
                                    String.Format("ALTER TABLE {0} ADD {1}", Table, definition), {"@t", "@c"}, {Table, definition.Split(" "c)(0)})
            Next
        End Sub

#End Region

#Region "CFDI"

        Public Function GetCFDIByUUID(UUID As String) As CLS_gMaestraInfo
            ' Returns whatever the DAL yields for the UUID. ExistComprobante relies on that being
            ' Nothing when no row matches.
            Return gMaestraDAL.GetEntityObjectByUUID(UUID, Nothing)
        End Function

        Public Function ExistComprobante(UUID As String) As Boolean
            ' Loads the whole row only to test whether it exists.
            Return GetCFDIByUUID(UUID) IsNot Nothing
        End Function

        ''' <summary>Stores the cancellation state, date and acknowledgement of the CFDI.</summary>
        Public Function Save(Info As CLS_gMaestraInfo) As Integer
            ' Returns the DAL's integer result of UpdateCancelacion unchanged.
            Return gMaestraDAL.UpdateCancelacion(Info)
        End Function

        ''' <summary>Stores the acknowledgement of the cancellation request together with the CFDI's state.</summary>
        Public Sub ActualizarAcuseSolicitudCancelacion(Info As CLS_gMaestraInfo)
            ' Makes the same DAL call as Save but discards its result.
            gMaestraDAL.UpdateCancelacion(Info)
        End Sub

        ''' <summary>The CFDIs that list the UUID among their related CFDIs (CfdiRelacionados).</summary>
        Public Function GetRelatedDocumentsFromAUUID(UUID As String) As List(Of CLS_gMaestraInfo)
            ' Reads the field names once, so every row in the loop maps with the same set.
            Dim f = Fields
            Dim result As New List(Of CLS_gMaestraInfo)
            Dim relations As String = TableOf(CLS_UUIDRelacionadoCFDI_BAL.BookName)
            ' A missing relations book yields an empty list rather than an error.
            If String.IsNullOrEmpty(relations) Then Return result
            ' Each relation row R pairs a related UUID (R.UUIDSAT) with the CFDI that lists it
            ' (R.IdgMaestraSAT). Rows with NUM_DOC at or below zero are excluded on both sides,
            ' and results come back in NUM_DOC order.
            Dim sql As String = String.Format("select GM.* from {0} GM inner join {1} R on R.IdgMaestraSAT = GM.NUM_DOC " &
                                              "where R.UUIDSAT = @uuid and R.NUM_DOC > 0 and GM.NUM_DOC > 0 order by GM.NUM_DOC",
                                              gMaestraDAL.GetTableName(), relations)
            ' The UUID is trimmed before binding, so a Nothing argument throws at Trim.
            For Each row As DataRow In gMaestraDAL.ExecuteDatatable(sql, "@uuid", UUID.Trim()).Rows
                result.Add(gMaestraDAL.GetEntityObject(row, f))
            Next
            Return result
        End Function

        ''' <summary>Relationship type (c_TipoRelacion, for example "04" substitution) under which the CFDI relates to others; "" when none.</summary>
        Public Function GetRelationshipTypeRelatedDocument(UUID As String) As String
            Dim relations As String = TableOf(CLS_UUIDRelacionadoCFDI_BAL.BookName)
            If String.IsNullOrEmpty(relations) Then Return String.Empty
            ' When the CFDI has several relation rows, top 1 without an order by returns one of
            ' them in no set order.
            Dim sql As String = String.Format("select top 1 R.TipoRelacionSAT from {0} R inner join {1} GM on R.IdgMaestraSAT = GM.NUM_DOC " &
                                              "where GM.{2} = @uuid and R.NUM_DOC > 0 and GM.NUM_DOC > 0",
                                              relations, gMaestraDAL.GetTableName(), Fields.UUID)
            Dim value = gMaestraDAL.ExecuteScalar(sql, "@uuid", UUID.Trim())
            ' Both a missing row (Nothing) and a NULL column become "". Any other value is
            ' trimmed.
            Return If(value Is Nothing OrElse IsDBNull(value), String.Empty, value.ToString().Trim())
        End Function

#End Region

#Region "Month view"

        ''' <summary>
        ''' Lists the 35 columns of #Maestra. This order must match both the create statement below
        ''' and the 35 values InsertMaestra selects, position by position.
        ''' </summary>
        Private Const MaestraColumns As String = "ID, UUID, Serie, Folio, RFCEmisor, RazonSocialEmisor, RFCReceptor, RazonSocialReceptor, Origen, TipoComprobante, " &
            "FechaFacturacion, FechaTimbrado, FormaDePago, MetodoDePago, Moneda, TipoCambio, Subtotal, Iva, Total, Anio, Mes, FechaPago, ClaveNomina, " &
            "TipoNomina, PeriodicidadPago, Version, AgrupacionId, Cancelado, Descuento, IdPDF, ISHImporte, ISHPorcentaje, IsValid, Fuente, EstatusCancelacion"

        ''' <summary>
        ''' Creates #Maestra on the connection with the month's CFDIs of gMaestraSAT (origin
        ''' "Clientes", "Proveedores", "Recibos de Nómina"; an empty origin takes all; cancelled
        ''' ones only when asked), each with the SAT's cancellation status (EstatusCancelacion, from
        ''' EstatusSAT; Guardata's CFDIs have none).
        ''' </summary>
        Public Sub GetDTbyMesAñoCalculado2(Mes As String, Anio As Integer, ShowCancelled As Boolean, Origen As String, conn As SqlConnection)
            ' #Maestra is a session temp table that lives only on conn. GetComprobantesGuardata,
            ' the payment steps and the credit-note steps must all run later on the same open
            ' connection. Calling this twice on one connection fails, because the table already
            ' exists.
            GDAL.ExecuteNonQuery("create table #Maestra (ID int, UUID nvarchar(50), Serie nvarchar(25), Folio nvarchar(40), RFCEmisor nvarchar(15), " &
                "RazonSocialEmisor nvarchar(254), RFCReceptor nvarchar(15), RazonSocialReceptor nvarchar(254), Origen nvarchar(50), TipoComprobante nvarchar(20), " &
                "FechaFacturacion datetime, FechaTimbrado datetime, FormaDePago nvarchar(50), MetodoDePago nvarchar(50), Moneda nvarchar(10), TipoCambio float, " &
                "Subtotal float, Iva float, Total float, Anio int, Mes nvarchar(20), FechaPago datetime, ClaveNomina nvarchar(50), TipoNomina nvarchar(5), " &
                "PeriodicidadPago nvarchar(5), Version nvarchar(10), AgrupacionId int, Cancelado int, Descuento float, IdPDF int, ISHImporte float, " &
                "ISHPorcentaje float, IsValid int, Fuente nvarchar(20), EstatusCancelacion nvarchar(50))", Nothing, Nothing, conn)
            ' AuditaNET's CFDIs go in first, using "SAT"-suffixed receipt columns and the
            ' EstatusSAT status. Because InsertMaestra skips UUIDs already in #Maestra, an
            ' AuditaNET row wins over a Guardata row with the same UUID. When the payroll receipt
            ' book is missing, the receipt columns are NULL.
            InsertMaestra(gMaestraDAL.GetTableName(), Fields, TableOf(New CLS_ReciboSAT_BAL().BookName), "SAT", "AuditaNET", Mes, Anio, ShowCancelled, Origen, conn)
        End Sub

        ''' <summary>Adds to #Maestra the month's CFDIs of Guardata's gMaestra that AuditaNET doesn't already hold.</summary>
        Public Sub GetComprobantesGuardata(Mes As String, Anio As Integer, ShowCancelled As Boolean, Origen As String, FieldsMaestra As CLS_gMaestraInfo.FieldNames, conn As SqlConnection)
            Dim table As String = TableOf(GDAL.m_BookName)
            ' Without Guardata's book, #Maestra keeps only AuditaNET's rows.
            If String.IsNullOrEmpty(table) Then Return
            ' Uses Guardata's default column names, an empty suffix and Fuente "Guardata". The
            ' cancellation status stays NULL for these rows.
            InsertMaestra(table, New CLS_gMaestraInfo.FieldNames(), TableOf(New CLS_ReciboBAL().BookName), "", "Guardata", Mes, Anio, ShowCancelled, Origen, conn)
        End Sub

        Private Shared Sub InsertMaestra(Table As String, f As CLS_gMaestraInfo.FieldNames, ReciboTable As String, Suffix As String, Fuente As String,
                                         Mes As String, Anio As Integer, ShowCancelled As Boolean, Origen As String, conn As SqlConnection)
            ' Whether a receipt table exists decides two things: whether the left join is added,
            ' and whether receipt columns are read from it or filled with NULL.
            Dim recibo As Boolean = Not String.IsNullOrEmpty(ReciboTable)
            ' Builds a receipt column reference. With a receipt table, r("FechaPago") gives
            ' "R.FechaPagoSAT" for suffix "SAT" and "R.FechaPago" for suffix "". Without one, it
            ' gives the literal NULL.
            Dim r As Func(Of String, String) = Function(column) If(recibo, "R." & column & Suffix, "NULL")
            ' Numeric and flag columns are wrapped in isnull(…, 0) so totals never come back NULL.
            ' The filters work as follows: month and year must match, an empty @origen accepts
            ' every origin, and @cancelados = 0 keeps only rows whose Cancelado is 0 or NULL.
            ' Placeholder {35} reads EstatusSAT only for the "SAT" suffix.
            Dim sql As String = String.Format(
                "insert into #Maestra ({0}) select GM.NUM_DOC, GM.{1}, GM.{2}, GM.{3}, GM.{4}, GM.{5}, GM.{6}, GM.{7}, GM.{8}, GM.{9}, GM.{10}, GM.{11}, " &
                "GM.{12}, GM.{13}, GM.{14}, isnull(GM.{15}, 0), isnull(GM.{16}, 0), isnull(GM.{17}, 0), isnull(GM.{18}, 0), GM.{19}, GM.{20}, {21}, {22}, {23}, {24}, " &
                "GM.{25}, isnull(GM.{26}, 0), isnull(GM.{27}, 0), isnull(GM.{28}, 0), isnull(GM.{29}, 0), isnull(GM.{30}, 0), isnull(GM.{31}, 0), isnull(GM.{32}, 0), @fuente, {35} " &
                "from {33} GM {34} where GM.NUM_DOC > 0 and GM.{20} = @mes and GM.{19} = @anio and (@origen = '' or GM.{8} = @origen) " &
                "and (@cancelados = 1 or isnull(GM.{27}, 0) = 0) and GM.{1} not in (select UUID from #Maestra)",
                MaestraColumns, f.UUID, f.Serie, f.Folio, f.RFCEmisor, f.RazonSocialEmisor, f.RFCReceptor, f.RazonSocialReceptor, f.Origen, f.TipoComprobante,
                f.FechaFacturacion, f.FechaTimbrado, f.FormaDePago, f.MetodoDePago, f.Moneda, f.TipoDeCambio, f.Subtotal, f.Iva, f.Total, f.Anio, f.Mes,
                r("FechaPago"), r("ClaveNomina"), r("TipoNomina"), r("PeriodicidadPago"),
                f.Version, f.AgrupacionId, f.Cancelado, f.Descuento, f.IdPDF, f.ISHImporte, f.ISHPorcentaje, f.IsValid,
                Table, If(recibo, String.Format("left join {0} R on R.IdgMaestra{1} = GM.NUM_DOC and R.NUM_DOC > 0", ReciboTable, Suffix), ""),
                If(Suffix = "SAT", "GM.EstatusSAT", "NULL"))
            ' Nothing for Mes or Origen is sent as "". An empty Origen means every origin, but an
            ' empty Mes only matches rows whose month column is empty.
            GDAL.ExecuteNonQuery(sql, {"@fuente", "@mes", "@anio", "@origen", "@cancelados"},
                                 {Fuente, If(Mes, ""), Anio, If(Origen, ""), If(ShowCancelled, 1, 0)}, conn)
        End Sub

        ''' <summary>Creates #Pagos with AuditaNET's payment complements that pay a CFDI of #Maestra.</summary>
        Public Sub GetPagosAuditaNet(conn As SqlConnection)
            ' #Pagos is filtered against #Maestra, so it must be created after #Maestra is filled.
            ' GetPagosGuardata only appends to it and has to follow this call.
            GDAL.ExecuteNonQuery("create table #Pagos (UUIDPago nvarchar(50), UUIDDoctoRel nvarchar(50), FechaPago datetime, NumParcialidad int, " &
                                 "ImpSaldoAnt float, ImpPagado float, ImpSaldoInsoluto float, Cancelado int, Fuente nvarchar(20))", Nothing, Nothing, conn)
            Dim pagos As New CLS_ComplementosPagosSATBAL()
            ' Passes the AuditaNET payment and related-document books with their field-name sets.
            ' Any of them missing makes InsertPagos add nothing.
            InsertPagos(gMaestraDAL.GetTableName(), Fields, TableOf(pagos.BookNamePagos), New CLS_PagoSATFieldsName(),
                        TableOf(pagos.BookNameDoctoRelacionado), New CLS_DoctoRelacionadoSATFieldsName(), "AuditaNET", conn)
        End Sub

        ''' <summary>Adds to #Pagos Guardata's payment complements that pay a CFDI of #Maestra.</summary>
        Public Sub GetPagosGuardata(conn As SqlConnection)
            Dim pagos As New CLS_ComplementosPagosBAL()
            ' Same insert as the AuditaNET step, but with Guardata's master, payment and
            ' related-document books and its default field names.
            InsertPagos(TableOf(GDAL.m_BookName), New CLS_gMaestraInfo.FieldNames(), TableOf(pagos.BookNamePagos), New CLS_Pago.FieldNames(),
                        TableOf(pagos.BookNameDoctoRelacionado), New CLS_DoctoRelacionado.FieldNames(), "Guardata", conn)
        End Sub

        Private Shared Sub InsertPagos(Maestra As String, f As CLS_gMaestraInfo.FieldNames, Pagos As String, p As CLS_Pago.FieldNames,
                                       Doctos As String, d As CLS_DoctoRelacionado.FieldNames, Fuente As String, conn As SqlConnection)
            ' All three tables are needed for the join chain, so a missing one skips the insert
            ' entirely.
            If String.IsNullOrEmpty(Maestra) OrElse String.IsNullOrEmpty(Pagos) OrElse String.IsNullOrEmpty(Doctos) Then Return
            ' Walks from each related document D to its payment P (through D's payment id), and
            ' from P to its payment CFDI GM. UUIDPago and Cancelado describe the payment CFDI;
            ' UUIDDoctoRel is the paid document. Only documents already in #Maestra are kept. For
            ' example, a payment X that pays A (in #Maestra) and B (not in it) adds one row, (X,
            ' A).
            Dim sql As String = String.Format(
                "insert into #Pagos (UUIDPago, UUIDDoctoRel, FechaPago, NumParcialidad, ImpSaldoAnt, ImpPagado, ImpSaldoInsoluto, Cancelado, Fuente) " &
                "select GM.{0}, D.{1}, P.{2}, D.{3}, isnull(D.{4}, 0), isnull(D.{5}, 0), isnull(D.{6}, 0), isnull(GM.{7}, 0), @fuente " &
                "from {8} D inner join {9} P on P.NUM_DOC = D.{10} inner join {11} GM on GM.NUM_DOC = P.{12} " &
                "where D.NUM_DOC > 0 and P.NUM_DOC > 0 and GM.NUM_DOC > 0 and D.{1} in (select UUID from #Maestra)",
                f.UUID, d.IdDocumento, p.FechaPago, d.NumParcialidad, d.ImpSaldoAnt, d.ImpPagado, d.ImpSaldoInsoluto, f.Cancelado,
                Doctos, Pagos, d.IdPago, Maestra, p.IdgMaestra)
            GDAL.ExecuteNonQuery(sql, {"@fuente"}, {Fuente}, conn)
        End Sub

        Public Function GetPagosCancelaciones(conn As SqlConnection) As DataTable
            ' Sorting keeps each paid document's payments together, in date order.
            Return GDAL.ExecuteDatatable("select * from #Pagos order by UUIDDoctoRel, FechaPago", Nothing, Nothing, conn)
        End Function

        ''' <summary>
        ''' Creates #NotasCredito with AuditaNET's credit notes (egreso CFDIs) issued before the end
        ''' of the month that relate to a CFDI of #Maestra.
        ''' </summary>
        Public Sub GetNotasCreditoAuditaNet(Anio As Integer, MesNumero As Integer, conn As SqlConnection)
            ' Created after #Maestra is filled. GetNotasCreditoGuardata only appends to this table
            ' and must follow on the same connection.
            GDAL.ExecuteNonQuery("create table #NotasCredito (UUID nvarchar(50), UUIDDoctoRelNC nvarchar(50), Serie nvarchar(25), Folio nvarchar(40), " &
                                 "FechaFacturacion datetime, Total float, Cancelado int, Fuente nvarchar(20))", Nothing, Nothing, conn)
            ' The "SAT" suffix makes the relation columns R.UUIDSAT and R.IdgMaestraSAT.
            InsertNotasCredito(gMaestraDAL.GetTableName(), Fields, TableOf(CLS_UUIDRelacionadoCFDI_BAL.BookName), "SAT", "AuditaNET", Anio, MesNumero, conn)
        End Sub

        Public Sub GetNotasCreditoGuardata(Anio As Integer, MesNumero As Integer, conn As SqlConnection)
            ' With an empty suffix, the Guardata relation columns become R.UUID and R.IdgMaestra.
            InsertNotasCredito(TableOf(GDAL.m_BookName), New CLS_gMaestraInfo.FieldNames(), TableOf(CLS_UUIDRelacionadoCFDI_BAL.BookNameGuardata), "", "Guardata", Anio, MesNumero, conn)
        End Sub

        Private Shared Sub InsertNotasCredito(Maestra As String, f As CLS_gMaestraInfo.FieldNames, Relations As String, Suffix As String, Fuente As String,
                                              Anio As Integer, MesNumero As Integer, conn As SqlConnection)
            ' Without the master or the relations book, no credit notes are added for that source.
            If String.IsNullOrEmpty(Maestra) OrElse String.IsNullOrEmpty(Relations) Then Return
            ' A row is kept only if the listing CFDI is an 'egreso', its FechaFacturacion is
            ' before @limite, and the UUID it relates to is in #Maestra. There is no lower date
            ' bound, so notes from earlier months are included too.
            Dim sql As String = String.Format(
                "insert into #NotasCredito (UUID, UUIDDoctoRelNC, Serie, Folio, FechaFacturacion, Total, Cancelado, Fuente) " &
                "select GM.{0}, R.UUID{1}, GM.{2}, GM.{3}, GM.{4}, isnull(GM.{5}, 0), isnull(GM.{6}, 0), @fuente " &
                "from {7} R inner join {8} GM on GM.NUM_DOC = R.IdgMaestra{1} " &
                "where R.NUM_DOC > 0 and GM.NUM_DOC > 0 and GM.{9} = 'egreso' and GM.{4} < @limite and R.UUID{1} in (select UUID from #Maestra)",
                f.UUID, Suffix, f.Serie, f.Folio, f.FechaFacturacion, f.Total, f.Cancelado, Relations, Maestra, f.TipoComprobante)
            ' The limit is the first day of the following month. For example, MesNumero 12 gives
            ' January 1 of Anio + 1, so the whole last day of the month counts. A MesNumero
            ' outside 1 to 12 throws from the Date constructor.
            GDAL.ExecuteNonQuery(sql, {"@fuente", "@limite"}, {Fuente, New Date(Anio, MesNumero, 1).AddMonths(1)}, conn)
        End Sub

        Public Function GetNotasCreditoCancelaciones(conn As SqlConnection) As DataTable
            ' Sorting groups each related document's credit notes together, in issue-date order.
            Return GDAL.ExecuteDatatable("select * from #NotasCredito order by UUIDDoctoRelNC, FechaFacturacion", Nothing, Nothing, conn)
        End Function

#End Region

    End Class

End Namespace
