/*
 * Runs SQL text against the database named by ConnectionString, opening a new connection for each
 * call and closing it before returning. A new instance copies the connection string from the
 * global configuration when one is set. Each Execute method follows the same steps: open, build
 * the command, bind parameters through SetCommandParameters when names are given, run, then
 * release. The methods differ in what they return and in the command timeout.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using LORVAVEX.PROCNASA;
using LORVAVEX.PROCNASA.DataAccess;

namespace LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.DataLayer
{
    public class CLS_BaseDataObject
    {
        private string m_ConnectionString;
        public string ConnectionString
        {
            get { return m_ConnectionString; }
            set { m_ConnectionString = value; }
        }

        /// <summary>
        /// If GLOBAL.CONFIG is null or its SystemConnectionString is empty, ConnectionString stays
        /// null, and SqlConnection.Open in the Execute methods throws until a value is assigned.
        /// </summary>
        public CLS_BaseDataObject()
        {
            if (GLOBAL.CONFIG != null && !String.IsNullOrEmpty(GLOBAL.CONFIG.SystemConnectionString))
            {
                this.ConnectionString = GLOBAL.CONFIG.SystemConnectionString.ToString();
            }
        }

        /// <summary>
        /// Runs a command and returns the affected row count; if Open or the command throws, the
        /// connection is still disposed but the command is not.
        /// </summary>
        public int ExecuteNonQuery(String CommandText, String[] ParamNames, object[] ParamValues)
        {
            using (SqlConnection Conn = new SqlConnection(this.ConnectionString))
            {
            Conn.Open();
            SqlCommand Comm = new SqlCommand(CommandText, Conn);
            Comm.CommandTimeout = 120; // Dar más tiempo
            // A null ParamNames skips binding entirely, so ParamValues is then never read and may
            // be null as well.
            if (ParamNames != null)
            {
                SetCommandParameters(Comm, ParamNames, ParamValues);
            }
            int iRet = Comm.ExecuteNonQuery();
            Conn.Close();
            if (Conn != null)
            {
                Conn.Dispose();
            }
            if (Comm != null)
            {
                Comm.Dispose();
            }
            return iRet;
            }
        }

        public object ExecuteScalar(String CommandText, String[] ParamNames, object[] ParamValues)
        {
            using (SqlConnection Conn = new SqlConnection(this.ConnectionString))
            {
            Conn.Open();
            SqlCommand Comm = new SqlCommand(CommandText, Conn);
            Comm.CommandTimeout = 120; // Dar más tiempo
            if (ParamNames != null)
            {
                SetCommandParameters(Comm, ParamNames, ParamValues);
            }
            // Returns the first column of the first row. The result is null when no rows come back
            // and DBNull.Value when that cell is SQL NULL.
            object oRet = Comm.ExecuteScalar();
            Conn.Close();
            if (Conn != null)
            {
                Conn.Dispose();
            }
            if (Comm != null)
            {
                Comm.Dispose();
            }
            return oRet;
            }
        }

        public DataTable ExecuteDatatable(String CommandText, String[] ParamNames, object[] ParamValues)
        {
            SqlConnection Conn;
            SqlCommand Comm;
            SqlDataAdapter Adapt;
            // Created outside the using block so the filled, disconnected table can still be
            // returned after the connection is disposed; with no rows it comes back empty, not
            // null.
            DataTable Tablita = new DataTable();

            using (Conn = new SqlConnection(this.ConnectionString))
            {
            Conn.Open();
            Comm = new SqlCommand(CommandText, Conn);
            // 480 seconds, four times the 120 used by the other two methods.
            Comm.CommandTimeout = 480; // Dar más tiempo

            if (ParamNames != null)
            {
                SetCommandParameters(Comm, ParamNames, ParamValues);
            }

            Adapt = new SqlDataAdapter(Comm);
            // Fill uses the connection that is already open and leaves it open; the Close call
            // below then shuts it.
            Adapt.Fill(Tablita);

            Conn.Close();

            if (Conn != null)
            {
                Conn.Dispose();
            }
            if (Comm != null)
            {
                Comm.Dispose();
            }
            if (Adapt != null)
            {
                Adapt.Dispose();
            }

            }
            return Tablita;

        }

        private void SetCommandParameters(SqlCommand Command, string[] ParamNames, object[] ParamValues)
        {
            if (ParamNames.Length == ParamValues.Length)
            {
                for (int i = 0; i <= ParamNames.Length - 1; i++)
                {
                    Command.Parameters.AddWithValue(ParamNames[i], ParamValues[i]);
                }
            }
        }
    }
}
