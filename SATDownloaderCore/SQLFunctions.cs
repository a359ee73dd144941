/*
 * Runs raw SQL text against SQL Server and returns a filled DataTable, a row count or a single
 * value. Each one-argument overload reads the connection string from the Global set by
 * SetGlobalConfig, which must be called first; the two-argument overloads take it directly. Every
 * call opens its own connection, disposes it on return and allows 999 seconds per command.
 */
using System;
using System.Data;
using System.Data.SqlClient;

namespace SATDownloaderCore.Classes
{
    public class SQLFunctions
    {
        private Global _global { get; set; }

        public void SetGlobalConfig(Global global)
        {
            _global = global;
        }

        public DataTable ExecuteDataTable(string query)
        {
            // Without SetGlobalConfig, _global is null and this line throws NullReferenceException
            // outside the wrapping try.
            return ExecuteDataTable(query, _global.EbookConnectionString);
        }

        public DataTable ExecuteDataTable(string query, string connectionString)
        {
            try
            {
                // A blank query or connection string is reported through the same wrapped error
                // path as a database failure.
                if (string.IsNullOrEmpty(query) || string.IsNullOrEmpty(connectionString))
                {
                    throw new Exception("No recibí los parámetros completos.");
                }
                using (SqlConnection cnn = new SqlConnection(connectionString))
                {
                    cnn.Open();
                    using (SqlCommand cmd = new SqlCommand(query, cnn))
                    {
                        cmd.CommandTimeout = 999;
                        DataTable tablaResultado = new DataTable();
                        // The adapter fills from the already open connection; the table can be
                        // returned after the connection is disposed because DataTable holds its
                        // rows in memory.
                        new SqlDataAdapter(cmd).Fill(tablaResultado);
                        return tablaResultado;
                    }
                }
            }
            catch (Exception e)
            {
                // The rethrown Exception carries only a message built from the original message
                // and the query; the original exception and its type are not attached.
                string msg = "Error: " + e.Message + ". Al intentar ejecutar el siguiente query: " + query + " - ExecuteDataTable";
                Console.WriteLine(msg);
                throw new Exception(msg);
            }
        }

        public object ExecuteNonQuery(string query)
        {
            return ExecuteNonQuery(query, _global.EbookConnectionString);
        }

        public object ExecuteNonQuery(string query, string connectionString)
        {
            try
            {
                if (string.IsNullOrEmpty(query) || string.IsNullOrEmpty(connectionString))
                {
                    throw new Exception("No recibí los parámetros completos.");
                }
                using (SqlConnection cnn = new SqlConnection(connectionString))
                {
                    cnn.Open();
                    using (SqlCommand cmd = new SqlCommand(query))
                    {
                        cmd.Connection = cnn;
                        cmd.CommandTimeout = 999;

                        // Returns the affected row count boxed as object, or -1 for statements
                        // that report no count.
                        return cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception e)
            {
                string msg = string.Format("Error: {1}. Al intentar ejecutar el siguiente query: {0} - ExecuteScalar", query, e.Message);
                Console.WriteLine(msg);
                throw new Exception(msg);
            }
        }

        public object ExecuteScalar(string query)
        {
            return ExecuteScalar(query, _global.EbookConnectionString);
        }

        public object ExecuteScalar(string query, string connectionString)
        {
            try
            {
                if (string.IsNullOrEmpty(query) || string.IsNullOrEmpty(connectionString))
                {
                    throw new Exception("No recibí los parámetros completos.");
                }
                using (SqlConnection cnn = new SqlConnection(connectionString))
                {
                    cnn.Open();
                    using (SqlCommand cmd = new SqlCommand(query))
                    {
                        cmd.Connection = cnn;
                        cmd.CommandTimeout = 999;

                        // Returns the first column of the first row, null when there are no rows,
                        // and DBNull.Value when that value is NULL.
                        return cmd.ExecuteScalar();
                    }
                }
            }
            catch (Exception e)
            {
                string msg = string.Format("Error: {1}. Al intentar ejecutar el siguiente query: {0} - ExecuteScalar", query, e.Message);
                Console.WriteLine(msg);
                throw new Exception(msg);
            }
        }
    }
}
