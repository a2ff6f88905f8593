/*
 * Runs SQL against the connection string named in configuration. Connections, commands and
 * adapters are created through the provider factory that the entry names, so callers stay
 * provider-neutral. Each public call opens its own connection and disposes it before returning.
 * Parameters arrive as SqlParameter but are copied into the provider's own parameter type.
 */
using System.Configuration;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;

namespace DBUnitity
{
    /// <summary>
    /// A plain ADO.NET helper over the provider web.config names for the connection string "BRAVONIA".
    /// </summary>
    public static class SQLHelper
    {
        /// <summary>
        /// Static initializers run in textual order, so this must stay above txtConnectionString,
        /// which reads it. A missing entry makes the type initializer throw.
        /// </summary>
        private static readonly ConnectionStringSettings Settings = ConfigurationManager.ConnectionStrings["BRAVONIA"];

        public static string txtConnectionString = Settings.ConnectionString;

        private static DbProviderFactory Factory
        {
            get { return DbProviderFactories.GetFactory(Settings.ProviderName); }
        }

        private static DbCommand Command(DbConnection connection, CommandType type, string sql, SqlParameter[] parameters)
        {
            DbCommand command = connection.CreateCommand();
            command.CommandType = type;
            command.CommandText = sql;
            if (parameters != null)
            {
                // Only the name and value are carried over; the type, size and direction of each
                // SqlParameter are dropped.
                foreach (SqlParameter p in parameters)
                {
                    DbParameter q = command.CreateParameter();
                    q.ParameterName = p.ParameterName;
                    q.Value = p.Value;
                    command.Parameters.Add(q);
                }
            }
            return command;
        }

        /// <summary>
        /// The caller owns the returned open connection and must dispose it.
        /// </summary>
        public static DbConnection Open(string conn)
        {
            DbConnection connection = Factory.CreateConnection();
            connection.ConnectionString = conn;
            connection.Open();
            return connection;
        }

        public static DataSet Query(string conn, string sql, params SqlParameter[] parameters)
        {
            DataSet ds = new DataSet();
            using (DbConnection connection = Open(conn))
            using (DbDataAdapter adapter = Factory.CreateDataAdapter())
            {
                adapter.SelectCommand = Command(connection, CommandType.Text, sql, parameters);
                // Each result set fills its own table in the DataSet, which outlives the disposed
                // connection.
                adapter.Fill(ds);
            }
            return ds;
        }

        public static object ExecuteScalar(string conn, CommandType type, string sql, params SqlParameter[] parameters)
        {
            using (DbConnection connection = Open(conn))
            {
                // Returns null when the query yields no rows.
                return Command(connection, type, sql, parameters).ExecuteScalar();
            }
        }

        /// <summary>Runs the statement in a transaction; the number of rows changed.</summary>
        public static int ExecuteNonQuery(string conn, CommandType type, string sql, params SqlParameter[] parameters)
        {
            using (DbConnection connection = Open(conn))
            using (DbTransaction transaction = connection.BeginTransaction())
            {
                DbCommand command = Command(connection, type, sql, parameters);
                // A command on a connection with a pending local transaction must be enlisted in
                // it, or providers such as SqlClient refuse to execute it.
                command.Transaction = transaction;
                int rows = command.ExecuteNonQuery();
                // If execution throws, Commit is skipped and disposing the transaction rolls it
                // back.
                transaction.Commit();
                return rows;
            }
        }

        /// <summary>Runs the statement outside a transaction (BACKUP and RESTORE).</summary>
        public static int ExecuteNonQueryNoTrans(string conn, CommandType type, string sql, params SqlParameter[] parameters)
        {
            using (DbConnection connection = Open(conn))
            {
                return Command(connection, type, sql, parameters).ExecuteNonQuery();
            }
        }
    }
}
