// Stands in for SQL Server as Microsoft.Data.SqlClient reaches it (that package speaks only TDS and
// cannot open a connection under Mono): SqlConnection opens a session on the local PostgreSQL
// through Npgsql. The SQL Server connection string is mapped as follows:
//   Data Source / Server  ".", "(local)", "localhost", "127.0.0.1" (any \instance) -> the local
//                         server's socket folder (PGHOST, else /var/run/postgresql); another name
//                         -> that host; ",port" -> that port
//   Initial Catalog / Database -> the database
//   Integrated Security=True   -> the signed-in user (PostgreSQL peer authentication)
//   User ID / Password         -> that PostgreSQL role and password
using System;
using System.Data;
using System.Data.Common;
using Npgsql;

namespace Microsoft.Data.SqlClient
{
    public sealed class SqlConnection : DbConnection
    {
        static SqlConnection()
        {
            // SQL Server's datetime has no kind: take DateTime values of any kind as PostgreSQL's timestamp does.
            AppContext.SetSwitch("Npgsql.EnableLegacyTimestampBehavior", true);
        }

        /// <summary>The PostgreSQL session while the connection is open.</summary>
        internal NpgsqlConnection Session;

        public SqlConnection() { }

        public SqlConnection(string connectionString)
        {
            ConnectionString = connectionString;
        }

        public override string ConnectionString { get; set; }

        public override string Database => Session?.Database;

        public override string DataSource => Session?.DataSource;

        public override string ServerVersion => Session?.ServerVersion;

        public override ConnectionState State => Session?.State ?? ConnectionState.Closed;

        public override void Open()
        {
            if (string.IsNullOrEmpty(ConnectionString))
                throw new InvalidOperationException("The ConnectionString property has not been initialized.");
            try
            {
                Session = new NpgsqlConnection(ToPostgreSql(ConnectionString));
                Session.Open();
            }
            catch (NpgsqlException e)
            {
                Session = null;
                throw new SqlException(e.Message, e);
            }
        }

        public override void Close()
        {
            Session?.Dispose();
            Session = null;
        }

        public override void ChangeDatabase(string databaseName) => Session.ChangeDatabase(databaseName);

        public new SqlTransaction BeginTransaction() => (SqlTransaction)BeginDbTransaction(IsolationLevel.Unspecified);

        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel) => new SqlTransaction(this, Session.BeginTransaction(isolationLevel));

        protected override DbCommand CreateDbCommand() => throw new NotSupportedException("Use new SqlCommand(text, connection).");

        protected override void Dispose(bool disposing)
        {
            if (disposing) Close();
            base.Dispose(disposing);
        }

        static string ToPostgreSql(string connectionString)
        {
            var sqlServer = new DbConnectionStringBuilder { ConnectionString = connectionString };
            var postgreSql = new NpgsqlConnectionStringBuilder();
            foreach (string key in sqlServer.Keys)
            {
                var value = sqlServer[key].ToString();
                switch (key.Replace(" ", "").ToLowerInvariant())
                {
                    case "datasource":
                    case "server":
                    case "address":
                    case "addr":
                    case "networkaddress":
                        var hostAndPort = (value.StartsWith("tcp:") ? value.Substring(4) : value).Split(',');
                        var host = hostAndPort[0].Split('\\')[0];
                        postgreSql.Host = host == "." || host == "(local)" || host == "localhost" || host == "127.0.0.1" || host == ""
                            ? Environment.GetEnvironmentVariable("PGHOST") ?? "/var/run/postgresql"
                            : host;
                        if (hostAndPort.Length > 1) postgreSql.Port = int.Parse(hostAndPort[1]);
                        break;
                    case "initialcatalog":
                    case "database":
                        postgreSql.Database = value;
                        break;
                    case "userid":
                    case "uid":
                    case "user":
                        postgreSql.Username = value;
                        break;
                    case "password":
                    case "pwd":
                        postgreSql.Password = value;
                        break;
                    case "integratedsecurity":
                    case "trustedconnection":
                        if (value.Equals("true", StringComparison.OrdinalIgnoreCase) || value.Equals("sspi", StringComparison.OrdinalIgnoreCase))
                            postgreSql.Username = Environment.UserName;
                        break;
                    case "connecttimeout":
                    case "connectiontimeout":
                        postgreSql.Timeout = int.Parse(value);
                        break;
                }
            }
            return postgreSql.ConnectionString;
        }
    }

    public sealed class SqlTransaction : DbTransaction
    {
        readonly SqlConnection connection;
        readonly NpgsqlTransaction transaction;

        internal SqlTransaction(SqlConnection connection, NpgsqlTransaction transaction)
        {
            this.connection = connection;
            this.transaction = transaction;
        }

        public override IsolationLevel IsolationLevel => transaction.IsolationLevel;

        protected override DbConnection DbConnection => connection;

        public override void Commit() => transaction.Commit();

        public override void Rollback() => transaction.Rollback();

        protected override void Dispose(bool disposing)
        {
            if (disposing) transaction.Dispose();
            base.Dispose(disposing);
        }
    }

    public sealed class SqlException : DbException
    {
        internal SqlException(string message, Exception innerException) : base(message, innerException) { HResult = unchecked((int)0x80131904); }
    }
}
