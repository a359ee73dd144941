/*
 * Builds and installs two SQL Server stored procedures, one for sales by customer and one for
 * purchases by supplier, each over a date range, then returns an EXEC statement that calls the
 * installed procedure. Each method uses the Satellite flag to pick table and procedure names, gets
 * physical table names from CLS_MAESTRA.GetHeaderTableName, and asks VerifyIfStoredExist whether
 * to emit CREATE or ALTER. It then assembles the T-SQL line by line from the column names carried
 * in the FieldNames arguments. The script runs through SqlHelper.ExecuteNonQuery against
 * ConnectionString, so the procedure exists before the caller receives the EXEC text. Inside each
 * procedure, ingreso rows are stored positive and egreso rows negated in a temporary table, and
 * the final query nets them per party and returns the 20 largest totals.
 */
using LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects;
using LORVAVEX.PROCNASA.DataAccess;
using System;
using System.Runtime.CompilerServices;
using System.Text;

namespace LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
{
    public partial class CLS_gMaestraDAL
    {
        /// <summary>
        /// Creates or alters the stored procedure with the top 20 customers by sales.
        /// </summary>
        /// <param name="Satellite">1 to use the SAT tables.</param>
        /// <returns>The script that executes the stored procedure.</returns>
        public string GerReporteVentasClientes8020GenericScript(int Satellite, CLS_gMaestraInfo.FieldNames FieldMaestra)
        {
            // sprocName first holds the bare procedure name, used for the existence check and the
            // DDL; after the script runs it is overwritten with the EXEC statement the method
            // returns.
            System.String sprocName;
            try
            {
                // sprocName
                string sprocNameOnly = string.Empty;

                // CREATE\ALTER condition
                string createAlter = string.Empty;

                // One CLS_MAESTRA instance resolves both the client table name and the maestra
                // table name.
                CLS_MAESTRA obCLS_MAESTRA = new CLS_MAESTRA();
                // Get header tables names
                string GenericTables = obCLS_MAESTRA.GetHeaderTableName("eClient");
                
                // maestra
                string maestraTableName = string.Empty;

                // Only the value 1 selects the SAT tables and the AUDITANET procedure name; any
                // other value, including 0 or a negative number, selects the standard tables and
                // the GUARDATA name.
                if (Satellite == 1)
                {
                    // maestra
                    maestraTableName = obCLS_MAESTRA.GetHeaderTableName($"{CLS_gMaestraDAL.m_BookName}SAT");

                    sprocName = "usp_AUDITANET_GET_VENTAS_POR_CLIENTE";

                    // The returned statement maps the procedure parameters to variables of the
                    // same name, so whoever runs it must supply @FechaInicial and @FechaFinal as
                    // parameters of its own command.
                    sprocNameOnly = "EXEC usp_AUDITANET_GET_VENTAS_POR_CLIENTE @FechaInicial = @FechaInicial,@FechaFinal = @FechaFinal";
                }
                else
                {
                    // maestra
                    maestraTableName = obCLS_MAESTRA.GetHeaderTableName(CLS_gMaestraDAL.m_BookName);

                    sprocName = "usp_GUARDATA_GET_VENTAS_POR_CLIENTE";

                    sprocNameOnly = "EXEC usp_GUARDATA_GET_VENTAS_POR_CLIENTE @FechaInicial = @FechaInicial,@FechaFinal = @FechaFinal";
                }

                // Determinamos si vamos a CREATE o ALTER item...
                if (VerifyIfStoredExist(sprocName) == false)
                {
                    // CREATE fails on a procedure that already exists and ALTER fails on one that
                    // does not, so the keyword follows the VerifyIfStoredExist check; the
                    // generated body is the same either way.
                    createAlter = "CREATE";
                }
                else
                {
                    createAlter = "ALTER";
                }

                // Vamos a crear el StroreProcedure...
                StringBuilder sb = new StringBuilder();

                sb.AppendLine($"{createAlter} PROCEDURE [dbo].[{sprocName}]");
                sb.AppendLine("      @FechaInicial datetime,");
                sb.AppendLine("      @FechaFinal datetime");
                sb.AppendLine("AS");
                sb.AppendLine("BEGIN");

                // The version marker is a SQL comment inside the procedure body and does not
                // affect execution.
                sb.AppendLine("--v1.0.1");

                // These statements drop the time of day: datediff counts whole days from day 0 and
                // dateadd adds them back, so a value at 15:30 becomes midnight of the same day.
                // The customer filter below truncates again, so the range covers whole days at
                // both ends.
                sb.AppendLine("set @FechaInicial =  dateadd(dd, datediff(dd, 0, @FechaInicial), 0)");
                sb.AppendLine("set @FechaFinal = dateadd(dd, datediff(dd, 0, @FechaFinal), 0)");
                sb.AppendLine("");

                // NOCOUNT keeps the inserts from sending row-count messages ahead of the final
                // result set.
                sb.AppendLine("SET NOCOUNT ON;");

                // #Results is a local temporary table that exists only for this execution; both
                // invoice kinds are written into it before any totals are taken.
                sb.AppendLine("create table #Results (RFC nvarchar(30), RazonSocial nvarchar(255), Iva float,Subtotal float, Descuento float, Total float)");
                sb.AppendLine("");

                sb.AppendLine("insert into #Results (RFC, RazonSocial, Iva, Subtotal, Descuento, Total)");
                // Each FieldMaestra member is written into the SQL text as a column name exactly
                // as given, so it must match a real column of the joined tables.
                sb.AppendLine($"select {FieldMaestra.RFCReceptor} as RFC, {FieldMaestra.RazonSocialReceptor} as RazonSocial, ");

                sb.AppendLine("Case");
                // A nonzero exchange rate converts the amount by multiplication, while a null or
                // zero rate leaves it as stored. For example, Iva 16 with rate 20 stores 320, and
                // Iva 16 with rate 0 stores 16. The same rule repeats for Subtotal, Descuento and
                // Total.
                sb.AppendLine($"when isnull({FieldMaestra.TipoDeCambio}, 0) !=0 then isnull({FieldMaestra.Iva}, 0) * isnull({FieldMaestra.TipoDeCambio}, 1)");
                sb.AppendLine($"else isnull({FieldMaestra.Iva}, 0)");
                sb.AppendLine("end as Iva,");

                sb.AppendLine("case");
                sb.AppendLine($"when isnull({FieldMaestra.TipoDeCambio}, 0) !=0 then isnull({FieldMaestra.Subtotal}, 0) * isnull({FieldMaestra.TipoDeCambio}, 1)");
                sb.AppendLine($"else isnull({FieldMaestra.Subtotal}, 0)");
                sb.AppendLine("end as Subtotal,");

                sb.AppendLine("case");
                sb.AppendLine($"when isnull({FieldMaestra.TipoDeCambio}, 0) !=0 then isnull({FieldMaestra.Descuento}, 0) * isnull({FieldMaestra.TipoDeCambio}, 1)");
                sb.AppendLine($"else isnull({FieldMaestra.Descuento}, 0)");
                sb.AppendLine("end as Descuento,");

                sb.AppendLine("case");
                sb.AppendLine($"when isnull({FieldMaestra.TipoDeCambio}, 0) !=0 then isnull({FieldMaestra.Total}, 0) * isnull({FieldMaestra.TipoDeCambio},1)");
                sb.AppendLine($"else isnull({FieldMaestra.Total}, 0)");
                sb.AppendLine("end as Total");

                // GM is the alias of the maestra table; only the num_doc filter qualifies a column
                // with it.
                sb.AppendLine($"from {maestraTableName} GM");
                // The inner join keeps only invoices whose receiver RFC matches an RFC value in
                // the client table; an invoice with no match is left out of the report.
                sb.AppendLine($"inner join {GenericTables} on RFC = {FieldMaestra.RFCReceptor}");
                sb.AppendLine("where");
                // This first insert takes customer invoices of type 'ingreso' that are not
                // cancelled, fall within the day range and have a positive num_doc.
                sb.AppendLine($"{FieldMaestra.Origen} = 'Clientes' and {FieldMaestra.TipoComprobante} = 'ingreso'");
                sb.AppendLine($"and {FieldMaestra.Cancelado} = 0 and DATEADD(DD, DATEDIFF(DD, 0, {FieldMaestra.FechaFacturacion} ), 0) between DATEADD(DD, DATEDIFF(DD, 0, @FechaInicial ), 0) and DATEADD(DD, DATEDIFF(DD, 0, @FechaFinal ), 0) and GM.num_doc > 0;");
                sb.AppendLine("");


                // The second insert repeats the first query for 'egreso' invoices with every
                // amount negated, so these documents subtract from a customer's ingreso amounts
                // when rows are summed.
                sb.AppendLine("insert into #Results (RFC, RazonSocial, Iva, Subtotal, Descuento, Total)");
                sb.AppendLine($"select {FieldMaestra.RFCReceptor} as RFC, {FieldMaestra.RazonSocialReceptor} as RazonSocial, ");

                sb.AppendLine("case ");
                // For example, an egreso with Iva 50 and rate 20 stores -1000, and with no rate it
                // stores -50.
                sb.AppendLine($"when isnull({FieldMaestra.TipoDeCambio}, 0) !=0 then isnull({FieldMaestra.Iva}, 0) * isnull({FieldMaestra.TipoDeCambio}, 1) *(-1)");
                sb.AppendLine($"else isnull({FieldMaestra.Iva}, 0) *-1");
                sb.AppendLine("end as Iva,");

                sb.AppendLine("case");
                sb.AppendLine($"when isnull({FieldMaestra.TipoDeCambio}, 0) !=0 then isnull({FieldMaestra.Subtotal}, 0) * isnull({FieldMaestra.TipoDeCambio}, 1) * -1");
                sb.AppendLine($"else isnull({FieldMaestra.Subtotal}, 0)*-1");
                sb.AppendLine("end as Subtotal,");

                sb.AppendLine("case");
                sb.AppendLine($"when isnull({FieldMaestra.TipoDeCambio}, 0) !=0 then isnull({FieldMaestra.Descuento}, 0) * isnull({FieldMaestra.TipoDeCambio}, 1) * (-1)");
                sb.AppendLine($"else isnull({FieldMaestra.Descuento}, 0) * (-1)");
                sb.AppendLine("end as Descuento,");

                sb.AppendLine("case");
                sb.AppendLine($"when isnull({FieldMaestra.TipoDeCambio}, 0) !=0 then isnull({FieldMaestra.Total}, 0) * isnull({FieldMaestra.TipoDeCambio}, 1)*-1");
                sb.AppendLine($"else isnull({FieldMaestra.Total}, 0)*-1");
                sb.AppendLine("end as total");

                sb.AppendLine($"from {maestraTableName} GM");
                sb.AppendLine($"inner join {GenericTables} on RFC = {FieldMaestra.RFCReceptor}");
                sb.AppendLine("where");
                sb.AppendLine($"{FieldMaestra.Origen} = 'Clientes' and {FieldMaestra.TipoComprobante} = 'egreso'");
                sb.AppendLine($"and {FieldMaestra.Cancelado} = 0 and DATEADD(DD, DATEDIFF(DD, 0, {FieldMaestra.FechaFacturacion} ), 0) between DATEADD(DD, DATEDIFF(DD, 0, @FechaInicial ), 0) and DATEADD(DD, DATEDIFF(DD, 0, @FechaFinal ), 0) and GM.num_doc > 0;");
                sb.AppendLine("");

                sb.AppendLine("-- Vamos a guardar en una variable el subtotal total de los ingresos...");
                sb.AppendLine("declare @SubTotal float");
                sb.AppendLine("select @SubTotal = sum(isnull(subtotal, 0)) from #Results ");
                // Rows are summed per RFC and name pair, so a customer with 1000 of ingreso and
                // 200 of egreso shows a Total of 800. Ranking is by that net Total and only the
                // first 20 rows are returned; customers tied at the cutoff come back in no defined
                // order.
                sb.AppendLine("select Top 20 RFC, RazonSocial,Sum(isnull(Subtotal, 0)) as Subtotal,Sum(isnull(Iva, 0)) as Iva, Sum(isnull(Descuento, 0)) as Descuento, Sum(isnull(Total, 0)) as Total");

                sb.AppendLine("from #Results");
                sb.AppendLine("group by RFC, RazonSocial");
                sb.AppendLine("order by Total desc");
                sb.AppendLine("");
                sb.AppendLine("drop table #Results");
                sb.AppendLine("End");

                // Running this text installs or replaces the procedure but does not produce the
                // report, which runs only when the returned EXEC statement is executed.
                LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(sb.ToString(), ConnectionString);

                // sproc escript...
                sprocName = sprocNameOnly;
            }
            catch (Exception ex)
            {
                // Any failure, including one from the existence check or a SQL error in the DDL,
                // reaches the caller and no EXEC text is returned.
                throw ex;
            }

            // On success the result is the EXEC statement for the chosen procedure, not its bare
            // name.
            return sprocName;
        }

        /// <summary>
        /// Creates or alters the stored procedure with the top 20 suppliers by purchases.
        /// </summary>
        /// <param name="Satellite">1 to use the SAT tables.</param>
        /// <returns>The script that executes the stored procedure.</returns>
        public string GerReporteComprasProveedores8020GenericScript(int Satellite, CLS_gMaestraInfo.FieldNames FieldMaestra, CLS_gComprobanteInfo.FieldNames FieldComprobante)
        {
            // As in the sales method, sprocName holds the bare name for the DDL and is replaced by
            // the EXEC text before the method returns.
            System.String sprocName;
            try
            {

                // sprocName
                string sprocNameOnly = string.Empty;

                // CREATE\ALTER condition
                string createAlter = string.Empty;

                CLS_MAESTRA obCLS_MAESTRA = new CLS_MAESTRA();

                // maestra
                string maestraTableName = string.Empty;
                // Purchase amounts come from the comprobante header table, whose name is resolved
                // for each variant alongside the maestra table.
                string gComprobanteTableName = string.Empty;

                // The value 1 selects the SAT maestra table with gComprobanteSATENC and the
                // AUDITANET name; any other value uses the standard pair with the GUARDATA name.
                if (Satellite == 1)
                {

                    // maestra
                    maestraTableName = obCLS_MAESTRA.GetHeaderTableName($"{CLS_gMaestraDAL.m_BookName}SAT");

                    sprocName = "usp_AUDITANET_GET_COMPRAS_POR_PROVEEDOR";

                    // gComprobanteENC
                    gComprobanteTableName = obCLS_MAESTRA.GetHeaderTableName($"gComprobanteSATENC");

                    // This EXEC statement uses the schema-qualified name and ends with a
                    // semicolon; the caller still supplies @FechaInicial and @FechaFinal.
                    sprocNameOnly = "EXEC [DBO].[usp_AUDITANET_GET_COMPRAS_POR_PROVEEDOR] @FechaInicial = @FechaInicial,@FechaFinal = @FechaFinal;";
                }
                else
                {

                    // maestra
                    maestraTableName = obCLS_MAESTRA.GetHeaderTableName(CLS_gMaestraDAL.m_BookName);

                    sprocName = "usp_GUARDATA_GET_COMPRAS_POR_PROVEEDOR";

                    // gComprobanteENC
                    gComprobanteTableName = obCLS_MAESTRA.GetHeaderTableName($"gComprobanteENC");

                    sprocNameOnly = "EXEC [DBO].[usp_GUARDATA_GET_COMPRAS_POR_PROVEEDOR] @FechaInicial = @FechaInicial,@FechaFinal = @FechaFinal;";
                }

                // Determinamos si vamos a CREATE o ALTER item...
                if (VerifyIfStoredExist(sprocName) == false)
                {
                    // The same CREATE or ALTER choice applies here, keyed on the procedure name
                    // picked for the variant.
                    createAlter = "CREATE";
                }
                else
                {
                    createAlter = "ALTER";
                }

                // Vamos a crear el StroreProcedure...
                StringBuilder sb = new StringBuilder();

                sb.AppendLine($"{createAlter} PROCEDURE [dbo].[{sprocName}]");
                sb.AppendLine("      @FechaInicial datetime,");
                sb.AppendLine("      @FechaFinal datetime");
                sb.AppendLine("AS");
                sb.AppendLine("BEGIN");
                // The version marker is a SQL comment in the procedure body with no effect on
                // execution.
                sb.AppendLine("--v1.0.2");

                // The parameters are truncated to midnight here and not again in the filters
                // below, so these lines matter. Without them, a start value of 10:00 would drop
                // invoices from that same day, because each invoice date is compared as midnight.
                sb.AppendLine("set @FechaInicial =  dateadd(dd, datediff(dd, 0, @FechaInicial), 0)");
                sb.AppendLine("set @FechaFinal = dateadd(dd, datediff(dd, 0, @FechaFinal), 0)");
                sb.AppendLine("");

                sb.AppendLine("SET NOCOUNT ON;");
                sb.AppendLine("create table #Results (RFC nvarchar(30), RazonSocial nvarchar(255), Iva float, Subtotal float, Descuento float, Total float)");
                sb.AppendLine("");

                sb.AppendLine("insert into #Results(RFC, RazonSocial, Iva, Subtotal, Descuento, Total)");
                // Suppliers are identified by the issuer RFC and name on the maestra row,
                // qualified with GM because two tables are joined.
                sb.AppendLine($"select GM.{FieldMaestra.RFCEmisor} as RFC, GM.{FieldMaestra.RazonSocialEmisor} as RazonSocial,");

                sb.AppendLine("case ");
                // Amounts are read from the comprobante header but converted with the maestra
                // row's exchange rate; a null or zero rate leaves them unchanged.
                sb.AppendLine($"when isnull(GM.{FieldMaestra.TipoDeCambio}, 0) !=0 then isnull(ComprobanteENC.{FieldComprobante.Iva}, 0) * isnull(GM.{FieldMaestra.TipoDeCambio}, 1)");
                sb.AppendLine($"else isnull(ComprobanteENC.{FieldComprobante.Iva}, 0)");
                sb.AppendLine("end as Iva,");

                sb.AppendLine("case");
                sb.AppendLine($"when isnull(GM.{FieldMaestra.TipoDeCambio}, 0) !=0 then isnull(ComprobanteENC.{FieldComprobante.Subtotal}, 0) * isnull(GM.{FieldMaestra.TipoDeCambio}, 1)");
                sb.AppendLine($"else isnull(ComprobanteENC.{FieldComprobante.Subtotal}, 0)");
                sb.AppendLine("end as Subtotal,");

                sb.AppendLine("case");
                sb.AppendLine($"when isnull(GM.{FieldMaestra.TipoDeCambio}, 0) !=0 then isnull(ComprobanteENC.{FieldComprobante.Descuento}, 0) * isnull(GM.{FieldMaestra.TipoDeCambio}, 1)");
                sb.AppendLine($"else isnull(ComprobanteENC.{FieldComprobante.Descuento}, 0)");
                sb.AppendLine("end as Descuento,");

                sb.AppendLine("case");
                sb.AppendLine($"when isnull(GM.{FieldMaestra.TipoDeCambio}, 0) !=0 then isnull(ComprobanteENC.{FieldComprobante.Total}, 0) * isnull(GM.{FieldMaestra.TipoDeCambio}, 1)");
                sb.AppendLine($"else isnull(ComprobanteENC.{FieldComprobante.Total}, 0)");
                sb.AppendLine("end as total");

                sb.AppendLine($"from {maestraTableName} GM");
                // The left outer join keeps maestra rows that have no header row; their amounts
                // become 0 through isnull, so they add nothing to the totals. A maestra row
                // matched by several header rows adds one row per match.
                sb.AppendLine($"left outer join {gComprobanteTableName} ComprobanteENC on (ComprobanteENC.{FieldComprobante.IdgMaestra} = GM.num_doc)");
                sb.AppendLine("where");
                // Only 'Proveedores' invoices of type 'ingreso' that are not cancelled, dated
                // within the range and with a positive num_doc are taken here.
                sb.AppendLine($"GM.{FieldMaestra.Origen} = 'Proveedores' and GM.{FieldMaestra.TipoComprobante} = 'ingreso'");
                sb.AppendLine($"and GM.{FieldMaestra.Cancelado} = 0 and dateadd(dd, datediff(dd, 0, GM.{FieldMaestra.FechaFacturacion}), 0) between @FechaInicial and @FechaFinal and GM.num_doc > 0;");
                sb.AppendLine("");


                // This 'egreso' pass negates every amount, so a header Total of 300 with rate 0
                // becomes -300 and reduces the supplier's net total.
                sb.AppendLine("insert into #Results(RFC, RazonSocial, Iva, Subtotal, Descuento, Total)");
                sb.AppendLine($"select GM.{FieldMaestra.RFCEmisor} as RFC, GM.{FieldMaestra.RazonSocialEmisor} as RazonSocial,");

                sb.AppendLine("case");
                sb.AppendLine($"when isnull(GM.{FieldMaestra.TipoDeCambio},0) !=0 then isnull(ComprobanteENC.{FieldComprobante.Iva},0) * isnull(GM.{FieldMaestra.TipoDeCambio}, 1)*(-1)");
                sb.AppendLine($"else isnull(ComprobanteENC.{FieldComprobante.Iva}, 0)*(-1)");
                sb.AppendLine("end as Iva,");

                sb.AppendLine("case");
                sb.AppendLine($"when isnull(GM.{FieldMaestra.TipoDeCambio}, 0) !=0 then isnull(ComprobanteENC.{FieldComprobante.Subtotal}, 0) * isnull(GM.{FieldMaestra.TipoDeCambio},1)*(-1)");
                sb.AppendLine($"else isnull(ComprobanteENC.{FieldComprobante.Subtotal},0)*(-1)");
                sb.AppendLine("end as Subtotal,");

                sb.AppendLine("case");
                sb.AppendLine($"when isnull(GM.{FieldMaestra.TipoDeCambio}, 0) !=0 then isnull(ComprobanteENC.{FieldComprobante.Descuento}, 0) * isnull(GM.{FieldMaestra.TipoDeCambio}, 1)*(-1)");
                sb.AppendLine($"else isnull(ComprobanteENC.{FieldComprobante.Descuento}, 0)*(-1)");
                sb.AppendLine("end as Descuento,");

                sb.AppendLine("case");
                sb.AppendLine($"when isnull(GM.{FieldMaestra.TipoDeCambio},0) !=0 then isnull(ComprobanteENC.{FieldComprobante.Total},0) * isnull(GM.{FieldMaestra.TipoDeCambio},1)*(-1)");
                sb.AppendLine($"else isnull(ComprobanteENC.{FieldComprobante.Total},0)*(-1)");
                sb.AppendLine("end as total");

                sb.AppendLine($"from {maestraTableName} GM");
                sb.AppendLine($"left outer join {gComprobanteTableName} ComprobanteENC on (ComprobanteENC.{FieldComprobante.IdgMaestra} = GM.num_doc)");
                sb.AppendLine("where");
                sb.AppendLine($"GM.{FieldMaestra.Origen} = 'Proveedores' and GM.{FieldMaestra.TipoComprobante} = 'egreso'");
                sb.AppendLine($"and GM.{FieldMaestra.Cancelado} = 0 and dateadd(dd, datediff(dd, 0, GM.{FieldMaestra.FechaFacturacion}), 0) between @FechaInicial and @FechaFinal and GM.num_doc > 0;");
                sb.AppendLine("");

                sb.AppendLine("declare @Total float");
                sb.AppendLine("select @Total = sum(isnull(Total, 0)) from #Results where Total >0");
                sb.AppendLine("");

                sb.AppendLine("create table #Results2 (RFC nvarchar(30),RazonSocial nvarchar(255),Iva float,Subtotal float,Total float,Participacion float,ParticipaAcum float,Clasificacion nvarchar(1))");
                sb.AppendLine("");

                sb.AppendLine("insert into #Results2(RFC, Iva, Subtotal, Total,Participacion)");
                sb.AppendLine("select RFC, Sum(isnull(Iva, 0))as Iva,  Sum(isnull(Subtotal, 0)) as Subtotal,Sum(isnull(Total, 0))as Total,");
                sb.AppendLine("Sum(isnull(Total, 0)) / @Total *100 as Participacion");

                sb.AppendLine("from #Results");
                sb.AppendLine("where Total >0");
                sb.AppendLine("group by RFC");
                sb.AppendLine("order by Total desc");
                sb.AppendLine("");
                // The top 20 is taken from #Results with every row, negative ones included,
                // grouped by RFC and name and ordered by net Total.
                sb.AppendLine("select Top 20 RFC, RazonSocial,Sum(isnull(Subtotal,0)) as Subtotal, Sum(isnull(Iva,0)) as Iva, Sum(isnull(Descuento, 0)) as Descuento, Sum(isnull(Total,0)) as Total");
                sb.AppendLine("from #Results");
                sb.AppendLine("group by RFC, RazonSocial");
                sb.AppendLine("order by Total desc");
                sb.AppendLine("");
                sb.AppendLine("drop table #Results");
                sb.AppendLine("drop table #Results2");
                sb.AppendLine("end");

                // As in the sales method, this installs or replaces the procedure only; the report
                // runs when the returned EXEC text is executed.
                LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(sb.ToString(), ConnectionString);

                // sproc escript...
                sprocName = sprocNameOnly;
            }
            catch (Exception ex)
            {
                // Errors from resolving table names, the existence check or the DDL reach the
                // caller, and no script is returned.
                throw ex;
            }

            // The result is the EXEC statement chosen in the Satellite branch.
            return sprocName;
        }
    }
}
