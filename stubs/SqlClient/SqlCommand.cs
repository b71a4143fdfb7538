// Part of the SQL Server stand-in (see SqlConnection.cs): SqlCommand hands its T-SQL batch and
// parameters to TSqlBatch, which runs it on PostgreSQL; readers and adapters read the result sets.
using System;
using System.Collections.Generic;
using System.Data;
using NpgsqlTypes;

namespace Microsoft.Data.SqlClient
{
    public sealed class SqlCommand : IDisposable
    {
        public SqlCommand() { }

        public SqlCommand(string cmdText) : this(cmdText, null, null) { }

        public SqlCommand(string cmdText, SqlConnection connection) : this(cmdText, connection, null) { }

        public SqlCommand(string cmdText, SqlConnection connection, SqlTransaction transaction)
        {
            CommandText = cmdText;
            Connection = connection;
            Transaction = transaction;
        }

        public string CommandText { get; set; }

        public SqlConnection Connection { get; set; }

        /// <summary>Kept for the callers: a PostgreSQL session runs every command inside its open transaction.</summary>
        public SqlTransaction Transaction { get; set; }

        public SqlParameterCollection Parameters { get; } = new SqlParameterCollection();

        /// <summary>Seconds each statement may run, as SQL Server's default: 30.</summary>
        public int CommandTimeout { get; set; } = 30;

        public SqlDataReader ExecuteReader() => new SqlDataReader(Run().Results);

        /// <summary>The first column of the first row of the first result set; null when there is none.</summary>
        public object ExecuteScalar()
        {
            var results = Run().Results;
            return results.Count > 0 && results[0].Rows.Count > 0 && results[0].Columns.Count > 0 ? results[0].Rows[0][0] : null;
        }

        public int ExecuteNonQuery() => Run().RecordsAffected;

        internal TSqlBatch Run()
        {
            if (Connection?.Session == null)
                throw new InvalidOperationException("The command requires an open and available Connection.");
            var batch = new TSqlBatch(Connection.Session, Parameters) { CommandTimeout = CommandTimeout };
            batch.Run(CommandText);
            return batch;
        }

        public void Dispose() { }
    }

    public sealed class SqlParameterCollection : List<SqlParameter>
    {
        public SqlParameter Add(string parameterName, SqlDbType sqlDbType) => Add(parameterName, sqlDbType, 0);

        public SqlParameter Add(string parameterName, SqlDbType sqlDbType, int size)
        {
            var parameter = new SqlParameter { ParameterName = parameterName, SqlDbType = sqlDbType, Size = size };
            Add(parameter);
            return parameter;
        }

        public SqlParameter AddWithValue(string parameterName, object value)
        {
            var parameter = new SqlParameter { ParameterName = parameterName, Value = value };
            Add(parameter);
            return parameter;
        }
    }

    public sealed class SqlParameter
    {
        SqlDbType? sqlDbType;

        public string ParameterName { get; set; }

        public int Size { get; set; }

        public object Value { get; set; }

        /// <summary>Set by the caller, or taken from the type of Value as SQL Server does.</summary>
        public SqlDbType SqlDbType
        {
            get
            {
                if (sqlDbType.HasValue) return sqlDbType.Value;
                switch (Value)
                {
                    case int _: return SqlDbType.Int;
                    case long _: return SqlDbType.BigInt;
                    case short _: return SqlDbType.SmallInt;
                    case byte _: return SqlDbType.TinyInt;
                    case bool _: return SqlDbType.Bit;
                    case decimal _: return SqlDbType.Decimal;
                    case double _: return SqlDbType.Float;
                    case float _: return SqlDbType.Real;
                    case DateTime _: return SqlDbType.DateTime;
                    case Guid _: return SqlDbType.UniqueIdentifier;
                    case byte[] _: return SqlDbType.VarBinary;
                    default: return SqlDbType.NVarChar;
                }
            }
            set { sqlDbType = value; }
        }

        /// <summary>The PostgreSQL type and value it is sent as; bit goes as smallint, the schema's bit type.</summary>
        internal (NpgsqlDbType, object) ToPostgreSql()
        {
            var value = Value ?? DBNull.Value;
            bool isNull = value == DBNull.Value;
            switch (SqlDbType)
            {
                case SqlDbType.Bit: return (NpgsqlDbType.Smallint, isNull ? value : (short)(Convert.ToBoolean(value) ? 1 : 0));
                case SqlDbType.TinyInt:
                case SqlDbType.SmallInt:
                case SqlDbType.Int: return (NpgsqlDbType.Integer, isNull ? value : Convert.ToInt32(value));
                case SqlDbType.BigInt: return (NpgsqlDbType.Bigint, isNull ? value : Convert.ToInt64(value));
                case SqlDbType.Decimal:
                case SqlDbType.Money:
                case SqlDbType.SmallMoney: return (NpgsqlDbType.Numeric, isNull ? value : Convert.ToDecimal(value));
                case SqlDbType.Float: return (NpgsqlDbType.Double, isNull ? value : Convert.ToDouble(value));
                case SqlDbType.Real: return (NpgsqlDbType.Real, isNull ? value : Convert.ToSingle(value));
                case SqlDbType.Date:
                case SqlDbType.DateTime:
                case SqlDbType.DateTime2:
                case SqlDbType.SmallDateTime: return (NpgsqlDbType.Timestamp, isNull ? value : Convert.ToDateTime(value));
                case SqlDbType.UniqueIdentifier: return (NpgsqlDbType.Uuid, isNull || value is Guid ? value : Guid.Parse(value.ToString()));
                case SqlDbType.Binary:
                case SqlDbType.VarBinary:
                case SqlDbType.Image: return (NpgsqlDbType.Bytea, value);
                default: return (NpgsqlDbType.Varchar, isNull ? value : Convert.ToString(value));
            }
        }
    }

    /// <summary>Reads the result sets of a batch, which are read in whole when the command runs.</summary>
    public sealed class SqlDataReader : IDisposable
    {
        readonly DataTableReader reader;

        internal SqlDataReader(List<DataTable> results)
        {
            reader = new DataTableReader(results.Count > 0 ? results.ToArray() : new[] { new DataTable() });
        }

        public bool Read() => reader.Read();

        public object this[string name] => reader[name];

        public object this[int i] => reader[i];

        public void Close() => reader.Close();

        public void Dispose() => reader.Dispose();
    }

    public sealed class SqlDataAdapter : IDisposable
    {
        readonly SqlCommand command;

        public SqlDataAdapter(string selectCommandText, SqlConnection selectConnection)
        {
            command = new SqlCommand(selectCommandText, selectConnection);
        }

        public int Fill(DataTable dataTable)
        {
            var results = command.Run().Results;
            if (results.Count > 0) dataTable.Load(results[0].CreateDataReader());
            return dataTable.Rows.Count;
        }

        public void Dispose() { }
    }
}
