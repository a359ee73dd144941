using System;
using System.Data;
using System.Data.SqlClient;
using LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects;

namespace LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
{
    /// <summary>
    /// Data access of the master CFDI book. The book name and the column names are virtual, so
    /// AuditaNET's gMaestraSAT (columns with the suffix "SAT") reuses every query.
    /// </summary>
    public partial class CLS_gMaestraDAL
    {
        /// <summary>Book name of the Guardata master; AuditaNET's book is this name plus "SAT".</summary>
        public const string m_BookName = "gMaestra";

        public CLS_gMaestraDAL()
        {
            ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString;
        }

        public string ConnectionString { get; set; }

        /// <summary>Book this DAL reads.</summary>
        public virtual string BookName { get { return m_BookName; } }

        /// <summary>Column names of the book this DAL reads.</summary>
        public virtual CLS_gMaestraInfo.FieldNames Fields { get { return new CLS_gMaestraInfo.FieldNames(); } }

        /// <summary>Physical table of the book, as registered in the book directory.</summary>
        public string GetTableName()
        {
            string table = new CLS_MAESTRA() { ConnectionString = ConnectionString }.GetHeaderTableName(BookName);
            if (string.IsNullOrEmpty(table))
            {
                throw new Exception(string.Format("No encontré la tabla de encabezado del book {0}", BookName));
            }
            return table;
        }

        /// <summary>True when a stored procedure with that name exists in the database.</summary>
        public bool VerifyIfStoredExist(string sprocName)
        {
            object count = ExecuteScalar("select count(*) from INFORMATION_SCHEMA.ROUTINES where ROUTINE_NAME = @name", "@name", sprocName);
            return Convert.ToInt32(count) > 0;
        }

        /// <summary>XML stored for the UUID, or an empty string when there is no live row for it.</summary>
        public string GetXML(string uuid)
        {
            return GetColumnByUUID(Fields.XML, uuid);
        }

        /// <summary>Cancellation acknowledgement (XML) stored for the UUID, or an empty string.</summary>
        public string GetAcuseCancelado(string uuid)
        {
            return GetColumnByUUID(Fields.AcuseCancelado, uuid);
        }

        private string GetColumnByUUID(string column, string uuid)
        {
            CLS_gMaestraInfo.FieldNames f = Fields;
            string sql = string.Format("select top 1 {0} from {1} where {2} = @uuid and {3} > 0 order by {3} desc", column, GetTableName(), f.UUID, f.ID);
            object value = ExecuteScalar(sql, "@uuid", (uuid ?? "").Trim());
            return value == null || value == DBNull.Value ? string.Empty : value.ToString();
        }

        /// <summary>The live row of the UUID read with the given column names, or null.</summary>
        public CLS_gMaestraInfo GetEntityObjectByUUID(string uuid, CLS_gMaestraInfo.FieldNames fields)
        {
            CLS_gMaestraInfo.FieldNames f = fields ?? Fields;
            string sql = string.Format("select top 1 * from {0} where {1} = @uuid and {2} > 0 order by {2} desc", GetTableName(), f.UUID, f.ID);
            DataTable table = ExecuteDatatable(sql, "@uuid", (uuid ?? "").Trim());
            return table.Rows.Count > 0 ? GetEntityObject(table.Rows[0], f) : null;
        }

        /// <summary>Maps a master row; a missing or NULL column leaves the property at its default.</summary>
        public CLS_gMaestraInfo GetEntityObject(DataRow row, CLS_gMaestraInfo.FieldNames f)
        {
            CLS_gMaestraInfo info = new CLS_gMaestraInfo();
            info.ID = Convert.ToInt32(Value(row, f.ID, 0));
            info.uuid = Text(row, f.UUID);
            info.Serie = Text(row, f.Serie);
            info.Folio = Text(row, f.Folio);
            info.RFCEmisor = Text(row, f.RFCEmisor);
            info.RazonSocialEmisor = Text(row, f.RazonSocialEmisor);
            info.RFCReceptor = Text(row, f.RFCReceptor);
            info.RazonSocialReceptor = Text(row, f.RazonSocialReceptor);
            info.Origen = Text(row, f.Origen);
            info.TipoComprobante = Text(row, f.TipoComprobante);
            info.FechaFacturacion = Convert.ToDateTime(Value(row, f.FechaFacturacion, default(DateTime)));
            info.FechaTimbrado = Convert.ToDateTime(Value(row, f.FechaTimbrado, default(DateTime)));
            info.FechaCancelacion = Convert.ToDateTime(Value(row, f.FechaCancelacion, default(DateTime)));
            info.FormaDePago = Text(row, f.FormaDePago);
            info.MetodoDePago = Text(row, f.MetodoDePago);
            info.Moneda = Text(row, f.Moneda);
            info.TipoDeCambio = Convert.ToDouble(Value(row, f.TipoDeCambio, 0d));
            info.Subtotal = Convert.ToDouble(Value(row, f.Subtotal, 0d));
            info.Descuento = Convert.ToDouble(Value(row, f.Descuento, 0d));
            info.Iva = Convert.ToDouble(Value(row, f.Iva, 0d));
            info.Total = Convert.ToDouble(Value(row, f.Total, 0d));
            info.Año = Convert.ToInt32(Value(row, f.Anio, 0));
            info.Mes = Text(row, f.Mes);
            info.VersionCFDI = Text(row, f.Version);
            info.Cancelado = Convert.ToBoolean(Value(row, f.Cancelado, false));
            info.XML = Text(row, f.XML);
            info.AcuseCancelado = Text(row, f.AcuseCancelado);
            info.AgrupacionId = Convert.ToInt32(Value(row, f.AgrupacionId, 0));
            info.IdPDF = Convert.ToInt32(Value(row, f.IdPDF, 0));
            info.ISHImporte = Convert.ToDouble(Value(row, f.ISHImporte, 0d));
            info.ISHPorcentaje = Convert.ToDouble(Value(row, f.ISHPorcentaje, 0d));
            info.IsValid = Convert.ToBoolean(Value(row, f.IsValid, false));
            return info;
        }

        /// <summary>Stores the cancellation state and acknowledgement of the UUID's live row.</summary>
        public int UpdateCancelacion(CLS_gMaestraInfo info)
        {
            CLS_gMaestraInfo.FieldNames f = Fields;
            string sql = string.Format("update {0} set {1} = @cancelado, {2} = @fecha, {3} = @acuse where {4} = @uuid and {5} > 0",
                GetTableName(), f.Cancelado, f.FechaCancelacion, f.AcuseCancelado, f.UUID, f.ID);
            object fecha = info.FechaCancelacion == default(DateTime) ? (object)DBNull.Value : info.FechaCancelacion;
            return ExecuteNonQuery(sql, new[] { "@cancelado", "@fecha", "@acuse", "@uuid" },
                new object[] { info.Cancelado ? 1 : 0, fecha, info.AcuseCancelado ?? "", info.uuid ?? "" });
        }

        private static object Value(DataRow row, string column, object whenMissing)
        {
            if (!row.Table.Columns.Contains(column) || row[column] == DBNull.Value) return whenMissing;
            return row[column];
        }

        private static string Text(DataRow row, string column)
        {
            return Value(row, column, "").ToString();
        }

        #region Commands

        /// <summary>
        /// Inside the table check (SqlHelper.CHKConnections open on this database) commands use its
        /// connection and transaction, where the books were just created; otherwise a new connection.
        /// </summary>
        private SqlConnection OpenConnection()
        {
            var chk = LORVAVEX.PROCNASA.DataAccess.SqlHelper.CHKConnections;
            if (chk != null && chk.ConnectionEbook != null && ConnectionString == LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                return chk.ConnectionEbook;
            SqlConnection conn = new SqlConnection(ConnectionString);
            conn.Open();
            return conn;
        }

        private static void Release(SqlConnection conn)
        {
            if (TransactionOf(conn) == null) conn.Dispose();
        }

        private static SqlTransaction TransactionOf(SqlConnection conn)
        {
            var chk = LORVAVEX.PROCNASA.DataAccess.SqlHelper.CHKConnections;
            return chk != null && ReferenceEquals(chk.ConnectionEbook, conn) ? chk.TransactionEbook : null;
        }

        public object ExecuteScalar(string sql, string name, object value)
        {
            SqlConnection conn = OpenConnection();
            try
            {
                using (SqlCommand cmd = new SqlCommand(sql, conn, TransactionOf(conn)))
                {
                    cmd.Parameters.AddWithValue(name, value ?? DBNull.Value);
                    return cmd.ExecuteScalar();
                }
            }
            finally { Release(conn); }
        }

        public DataTable ExecuteDatatable(string sql, string name, object value)
        {
            return ExecuteDatatable(sql, new[] { name }, new[] { value });
        }

        public DataTable ExecuteDatatable(string sql, string[] names, object[] values)
        {
            SqlConnection conn = OpenConnection();
            try { return ExecuteDatatable(sql, names, values, conn); }
            finally { Release(conn); }
        }

        /// <summary>Runs on an open connection, so temporary tables made earlier on it are seen.</summary>
        public static DataTable ExecuteDatatable(string sql, string[] names, object[] values, SqlConnection conn)
        {
            using (SqlCommand cmd = new SqlCommand(sql, conn, TransactionOf(conn)))
            {
                AddParameters(cmd, names, values);
                DataTable table = new DataTable();
                using (SqlDataAdapter adapter = new SqlDataAdapter(cmd))
                {
                    adapter.Fill(table);
                }
                return table;
            }
        }

        public int ExecuteNonQuery(string sql, string[] names, object[] values)
        {
            SqlConnection conn = OpenConnection();
            try { return ExecuteNonQuery(sql, names, values, conn); }
            finally { Release(conn); }
        }

        /// <summary>Runs on an open connection, so temporary tables made on it stay for later commands.</summary>
        public static int ExecuteNonQuery(string sql, string[] names, object[] values, SqlConnection conn)
        {
            using (SqlCommand cmd = new SqlCommand(sql, conn, TransactionOf(conn)))
            {
                AddParameters(cmd, names, values);
                return cmd.ExecuteNonQuery();
            }
        }

        private static void AddParameters(SqlCommand cmd, string[] names, object[] values)
        {
            if (names == null) return;
            for (int i = 0; i < names.Length; i++)
            {
                cmd.Parameters.AddWithValue(names[i], values[i] ?? DBNull.Value);
            }
        }

        #endregion
    }
}
