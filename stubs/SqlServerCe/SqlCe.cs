// Stand-in for SQL Server Compact (System.Data.SqlServerCe), which has no Linux build:
// only the members that the project calls, handing on to SQLite through Mono.Data.Sqlite.
// A connection string "Data Source=X.sdf" opens the SQLite file X.sdf.
using System;
using System.Data;
using System.Data.Common;
using Mono.Data.Sqlite;

namespace System.Data.SqlServerCe
{
    public sealed class SqlCeConnection : DbConnection
    {
        internal readonly SqliteConnection Inner;

        public SqlCeConnection(string connectionString)
        {
            Inner = new SqliteConnection(connectionString);
        }

        public override string ConnectionString { get { return Inner.ConnectionString; } set { Inner.ConnectionString = value; } }
        public override string Database { get { return Inner.Database; } }
        public override string DataSource { get { return Inner.DataSource; } }
        public override string ServerVersion { get { return Inner.ServerVersion; } }
        public override ConnectionState State { get { return Inner.State; } }
        public override void ChangeDatabase(string databaseName) { Inner.ChangeDatabase(databaseName); }
        public override void Open() { Inner.Open(); }
        public override void Close() { Inner.Close(); }
        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel) { return Inner.BeginTransaction(isolationLevel); }
        protected override DbCommand CreateDbCommand() { return new SqlCeCommand(string.Empty, this); }
        protected override void Dispose(bool disposing) { if (disposing) Inner.Dispose(); base.Dispose(disposing); }

        // "Columns": TABLE_CATALOG, TABLE_SCHEMA, TABLE_NAME, COLUMN_NAME, ORDINAL_POSITION, DATA_TYPE.
        // "IndexColumns": CONSTRAINT_CATALOG, CONSTRAINT_SCHEMA, CONSTRAINT_NAME, TABLE_CATALOG, TABLE_SCHEMA, TABLE_NAME, COLUMN_NAME (the key columns).
        public override DataTable GetSchema(string collectionName, string[] restrictionValues)
        {
            var tableName = restrictionValues != null && restrictionValues.Length > 2 ? restrictionValues[2] : null;
            var result = new DataTable(collectionName);
            bool columns = string.Equals(collectionName, "Columns", StringComparison.OrdinalIgnoreCase);
            string[] names = columns
                ? new[] { "TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME", "COLUMN_NAME", "ORDINAL_POSITION", "DATA_TYPE" }
                : new[] { "CONSTRAINT_CATALOG", "CONSTRAINT_SCHEMA", "CONSTRAINT_NAME", "TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME", "COLUMN_NAME" };
            foreach (var name in names) result.Columns.Add(name, name == "ORDINAL_POSITION" ? typeof(int) : typeof(string));

            var cmd = new SqliteCommand("SELECT name, type, pk FROM pragma_table_info(@t)", Inner);
            cmd.Parameters.AddWithValue("@t", tableName ?? string.Empty);
            using (var reader = cmd.ExecuteReader())
            {
                int ordinal = 1;
                while (reader.Read())
                {
                    var column = reader.GetString(0);
                    if (columns)
                        result.Rows.Add(null, null, tableName, column, ordinal++, reader.GetString(1));
                    else if (reader.GetInt64(2) > 0)
                        result.Rows.Add(null, null, "PK_" + tableName, null, null, tableName, column);
                }
            }
            return result;
        }
    }

    public sealed class SqlCeCommand : DbCommand
    {
        private const string Identity = "@@IDENTITY";
        internal readonly SqliteCommand Inner;
        private SqlCeConnection _connection;

        public SqlCeCommand() : this(string.Empty, null) { }

        public SqlCeCommand(string commandText, SqlCeConnection connection)
        {
            Inner = new SqliteCommand();
            CommandText = commandText;
            Connection = connection;
        }

        // SQL Server Compact's @@IDENTITY is SQLite's last_insert_rowid(), and its "select top N ..." is SQLite's "select ... limit N".
        private static readonly System.Text.RegularExpressions.Regex Top =
            new System.Text.RegularExpressions.Regex(@"select\s+top\s+(\d+)\s+([^()]*?)\s*(?=\)|$)", System.Text.RegularExpressions.RegexOptions.IgnoreCase);
        public override string CommandText
        {
            get { return Inner.CommandText; }
            set { Inner.CommandText = Top.Replace((value ?? string.Empty).Replace(Identity, "last_insert_rowid()"), "select $2 limit $1"); _identity = (value ?? string.Empty).Contains(Identity); }
        }
        private bool _identity;

        public new SqlCeConnection Connection
        {
            get { return _connection; }
            set { _connection = value; Inner.Connection = value == null ? null : value.Inner; }
        }

        public override int CommandTimeout { get { return Inner.CommandTimeout; } set { Inner.CommandTimeout = value; } }
        public override CommandType CommandType { get { return Inner.CommandType; } set { Inner.CommandType = value; } }
        public override bool DesignTimeVisible { get; set; }
        public override UpdateRowSource UpdatedRowSource { get { return Inner.UpdatedRowSource; } set { Inner.UpdatedRowSource = value; } }
        protected override DbConnection DbConnection { get { return Connection; } set { Connection = (SqlCeConnection)value; } }
        protected override DbParameterCollection DbParameterCollection { get { return Inner.Parameters; } }
        protected override DbTransaction DbTransaction { get { return Inner.Transaction; } set { Inner.Transaction = (SqliteTransaction)value; } }
        public override void Cancel() { Inner.Cancel(); }
        public override void Prepare() { Inner.Prepare(); }
        protected override DbParameter CreateDbParameter() { return Inner.CreateParameter(); }

        // SQL Server Compact stores a 'True' or 'False' written to a bit column as 1 or 0; SQLite keeps the text, which
        // Mono.Data.Sqlite reads back as false: after a write, the table's bit columns that hold such a text are made bits.
        private static readonly System.Text.RegularExpressions.Regex Written =
            new System.Text.RegularExpressions.Regex(@"^\s*(?:update|insert\s+into)\s+(\w+)", System.Text.RegularExpressions.RegexOptions.IgnoreCase);
        public override int ExecuteNonQuery()
        {
            int rows = Inner.ExecuteNonQuery();
            var table = Written.Match(CommandText);
            if (table.Success)
            {
                var bits = new System.Collections.Generic.List<string>();
                var info = new SqliteCommand("SELECT name FROM pragma_table_info(@t) WHERE upper(type) = 'BIT'", Inner.Connection);
                info.Parameters.AddWithValue("@t", table.Groups[1].Value);
                using (var reader = info.ExecuteReader())
                    while (reader.Read()) bits.Add(reader.GetString(0));
                foreach (var bit in bits)
                    new SqliteCommand("UPDATE " + table.Groups[1].Value + " SET " + bit + " = upper(" + bit + ") = 'TRUE' WHERE upper(" + bit + ") IN ('TRUE', 'FALSE')", Inner.Connection).ExecuteNonQuery();
            }
            return rows;
        }

        // SQL Server Compact answers @@IDENTITY as a numeric (decimal).
        public override object ExecuteScalar()
        {
            var value = Inner.ExecuteScalar();
            return _identity && value != null && value != DBNull.Value ? Convert.ToDecimal(value) : value;
        }

        public new SqlCeDataReader ExecuteReader() { return new SqlCeDataReader(Inner.ExecuteReader()); }
        protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior) { return new SqlCeDataReader(Inner.ExecuteReader(behavior)); }
    }

    public sealed class SqlCeDataReader : DbDataReader
    {
        private readonly SqliteDataReader _inner;
        internal SqlCeDataReader(SqliteDataReader inner) { _inner = inner; }

        // SQL Server Compact's type names for the declared SQLite types.
        public override string GetDataTypeName(int ordinal)
        {
            var declared = (_inner.GetDataTypeName(ordinal) ?? string.Empty).ToUpperInvariant();
            if (declared.Contains("DATE")) return "DateTime";
            if (declared.Contains("INT")) return "Int";
            if (declared.Contains("BIT")) return "Bit";
            return "NVarChar";
        }

        public override bool Read() { return _inner.Read(); }
        public override void Close() { _inner.Close(); }
        public override int FieldCount { get { return _inner.FieldCount; } }
        public override object this[int ordinal] { get { return _inner[ordinal]; } }
        public override object this[string name] { get { return _inner[name]; } }
        public override int RecordsAffected { get { return _inner.RecordsAffected; } }
        public override bool HasRows { get { return _inner.HasRows; } }
        public override bool IsClosed { get { return _inner.IsClosed; } }
        public override int Depth { get { return _inner.Depth; } }
        public override bool NextResult() { return _inner.NextResult(); }
        public override bool GetBoolean(int ordinal) { return _inner.GetBoolean(ordinal); }
        public override byte GetByte(int ordinal) { return _inner.GetByte(ordinal); }
        public override long GetBytes(int ordinal, long dataOffset, byte[] buffer, int bufferOffset, int length) { return _inner.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length); }
        public override char GetChar(int ordinal) { return _inner.GetChar(ordinal); }
        public override long GetChars(int ordinal, long dataOffset, char[] buffer, int bufferOffset, int length) { return _inner.GetChars(ordinal, dataOffset, buffer, bufferOffset, length); }
        public override DateTime GetDateTime(int ordinal) { return _inner.GetDateTime(ordinal); }
        public override decimal GetDecimal(int ordinal) { return _inner.GetDecimal(ordinal); }
        public override double GetDouble(int ordinal) { return _inner.GetDouble(ordinal); }
        public override Type GetFieldType(int ordinal) { return _inner.GetFieldType(ordinal); }
        public override float GetFloat(int ordinal) { return _inner.GetFloat(ordinal); }
        public override Guid GetGuid(int ordinal) { return _inner.GetGuid(ordinal); }
        public override short GetInt16(int ordinal) { return _inner.GetInt16(ordinal); }
        public override int GetInt32(int ordinal) { return _inner.GetInt32(ordinal); }
        public override long GetInt64(int ordinal) { return _inner.GetInt64(ordinal); }
        public override string GetName(int ordinal) { return _inner.GetName(ordinal); }
        public override int GetOrdinal(string name) { return _inner.GetOrdinal(name); }
        public override string GetString(int ordinal) { return _inner.GetString(ordinal); }
        public override object GetValue(int ordinal) { return _inner.GetValue(ordinal); }
        public override int GetValues(object[] values) { return _inner.GetValues(values); }
        public override bool IsDBNull(int ordinal) { return _inner.IsDBNull(ordinal); }
        public override System.Collections.IEnumerator GetEnumerator() { return _inner.GetEnumerator(); }
    }

    public sealed class SqlCeDataAdapter : IDisposable
    {
        private readonly SqliteDataAdapter _inner;
        public SqlCeDataAdapter(SqlCeCommand selectCommand) { _inner = new SqliteDataAdapter(selectCommand.Inner); }
        public int Fill(DataTable dataTable) { return _inner.Fill(dataTable); }
        public void Dispose() { _inner.Dispose(); }
    }
}
