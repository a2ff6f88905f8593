// Stand-in for Microsoft SQL Server, which can't be had here: an ADO.NET provider that takes the T-SQL
// 012_BRAVONIA sends and hands it on to MariaDB through MySqlConnector, rewriting only the T-SQL
// constructs that SQL uses (see TSql.Rewrite). BACKUP DATABASE and RESTORE DATABASE are carried out with
// MariaDB's own dump and load programs.
using System;
using System.Data;
using System.Data.Common;
using System.Linq;
using System.Text.RegularExpressions;
using MySqlConnector;

namespace TSqlOnMariaDb
{
    /// <summary>The provider's factory, named in web.config (system.data/DbProviderFactories).</summary>
    public sealed class TSqlProviderFactory : DbProviderFactory
    {
        public static readonly TSqlProviderFactory Instance = new TSqlProviderFactory();

        public override DbConnection CreateConnection() { return new TSqlConnection(); }
        public override DbCommand CreateCommand() { return new TSqlCommand(); }
        public override DbDataAdapter CreateDataAdapter() { return new TSqlDataAdapter(); }
        public override DbParameter CreateParameter() { return new MySqlParameter(); }
    }

    public sealed class TSqlConnection : DbConnection
    {
        internal readonly MySqlConnection Inner = new MySqlConnection();
        /// <summary>The connection string as given (once open, Inner's leaves out the password).</summary>
        internal string Given;

        public override string ConnectionString
        {
            get { return Inner.ConnectionString; }
            set { Inner.ConnectionString = Given = value; }
        }
        public override string Database { get { return Inner.Database; } }
        public override string DataSource { get { return Inner.DataSource; } }
        public override string ServerVersion { get { return Inner.ServerVersion; } }
        public override ConnectionState State { get { return Inner.State; } }
        public override void ChangeDatabase(string databaseName) { Inner.ChangeDatabase(databaseName); }
        public override void Close() { Inner.Close(); }
        public override void Open() { Inner.Open(); }
        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel) { return Inner.BeginTransaction(isolationLevel); }
        protected override DbCommand CreateDbCommand() { return new TSqlCommand { Connection = this }; }
        protected override void Dispose(bool disposing) { if (disposing) Inner.Dispose(); base.Dispose(disposing); }
    }

    /// <summary>A command whose T-SQL text is rewritten for MariaDB when it runs.</summary>
    public sealed class TSqlCommand : DbCommand
    {
        private readonly MySqlCommand inner = new MySqlCommand();
        private TSqlConnection connection;

        public override string CommandText { get; set; }
        public override int CommandTimeout { get { return inner.CommandTimeout; } set { inner.CommandTimeout = value; } }
        public override CommandType CommandType { get; set; } = CommandType.Text;
        public override bool DesignTimeVisible { get; set; }
        public override UpdateRowSource UpdatedRowSource { get { return inner.UpdatedRowSource; } set { inner.UpdatedRowSource = value; } }
        protected override DbConnection DbConnection
        {
            get { return connection; }
            set { connection = (TSqlConnection)value; inner.Connection = connection == null ? null : connection.Inner; }
        }
        protected override DbParameterCollection DbParameterCollection { get { return inner.Parameters; } }
        protected override DbTransaction DbTransaction
        {
            get { return inner.Transaction; }
            set { inner.Transaction = (MySqlTransaction)value; }
        }

        public override void Cancel() { inner.Cancel(); }
        public override void Prepare() { }
        protected override DbParameter CreateDbParameter() { return new MySqlParameter(); }

        private MySqlCommand Ready()
        {
            inner.CommandText = CommandType == CommandType.StoredProcedure ? CommandText : TSql.Rewrite(CommandText);
            inner.CommandType = CommandType;
            return inner;
        }

        /// <summary>
        /// A batch holding BACKUP or RESTORE runs statement by statement; "use master" (SQL Server's own
        /// database, which MariaDB hasn't) is passed over.
        /// </summary>
        public override int ExecuteNonQuery()
        {
            if (!TSql.Split(CommandText).Any(TSql.IsBackupOrRestore)) return Ready().ExecuteNonQuery();
            int rows = 0;
            foreach (string statement in TSql.Split(CommandText))
            {
                if (TSql.IsBackupOrRestore(statement)) rows += TSql.BackupOrRestore(statement, connection);
                else if (!Regex.IsMatch(statement, @"^\s*use\s+master\s*$", RegexOptions.IgnoreCase))
                    rows += new TSqlCommand { Connection = connection, CommandText = statement, Transaction = Transaction }.ExecuteNonQuery();
            }
            return rows;
        }
        public override object ExecuteScalar() { return Ready().ExecuteScalar(); }
        protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior) { return Ready().ExecuteReader(behavior); }
    }

    public sealed class TSqlDataAdapter : DbDataAdapter
    {
    }
}
