using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Linq;
using System.Text.RegularExpressions;
using Npgsql;

namespace LorviNor.Helpers.Data
{
    /// <summary>
    /// ADO wrapper: runs SQL text and stored procedures on the database of its connection string, and writes DataTable changes back.
    /// The connection string's "Provider" setting chooses the database: "Provider=Npgsql" is PostgreSQL
    /// (SQL Server's stand-in on Linux, where the procedures are functions), any other provider is SQL Server.
    /// </summary>
    public class clsHelperMngIns_AdoDataSet : IDisposable
    {
        private readonly DbConnection _connection;
        private readonly DbProviderFactory _factory;
        private readonly bool _isPostgreSql;

        public clsHelperMngIns_AdoDataSet(string prmConnStr)
        {
            _connection = CreateConnection(prmConnStr);
            _isPostgreSql = _connection is NpgsqlConnection;
            _factory = _isPostgreSql ? (DbProviderFactory)NpgsqlFactory.Instance : SqlClientFactory.Instance;
            _connection.Open();
        }

        public static DbConnection CreateConnection(string prmConnStr)
        {
            var builder = new DbConnectionStringBuilder() { ConnectionString = prmConnStr };
            object provider;
            builder.TryGetValue("Provider", out provider);
            builder.Remove("Provider");
            DbConnection connection;
            if (Convert.ToString(provider).StartsWith("Npgsql", StringComparison.OrdinalIgnoreCase))
                connection = new NpgsqlConnection();
            else
                connection = new SqlConnection();
            connection.ConnectionString = builder.ConnectionString;
            return connection;
        }

        public DataTable FillDataTable(string prmSql)
        {
            var dt = new DataTable();
            using (var adapter = createAdapter(prmSql))
            {
                adapter.Fill(dt);
            }
            return dt;
        }

        /// <summary>Runs a select and keeps its schema, so that the table's changes can be written back by UpdateDataTable.</summary>
        public DataTable GetSelectCommand(string prmSql)
        {
            var dt = new DataTable();
            using (var adapter = createAdapter(prmSql))
            {
                adapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                adapter.FillSchema(dt, SchemaType.Source);
                adapter.Fill(dt);
            }
            return dt;
        }

        public void ExecuteSp(string prmSpName, Dictionary<string, object> prmParams = null)
        {
            using (var cmd = createSpCommand(prmSpName, prmParams))
            {
                cmd.ExecuteNonQuery();
            }
        }

        public DataSet ExecuteSpDataSet(string prmSpName, Dictionary<string, object> prmParams = null)
        {
            var ds = new DataSet();
            using (var cmd = createSpCommand(prmSpName, prmParams))
            using (var adapter = _factory.CreateDataAdapter())
            {
                adapter.SelectCommand = cmd;
                adapter.Fill(ds);
            }
            return ds;
        }

        public DataTable ExecuteSpDataTable(string prmSpName, Dictionary<string, object> prmParams = null)
        {
            var ds = ExecuteSpDataSet(prmSpName, prmParams);
            return ds.Tables.Count > 0 ? ds.Tables[0] : new DataTable();
        }

        /// <summary>Writes the added, changed and deleted rows of the table named by its TableName.</summary>
        public void UpdateDataTable(DataTable prmDt)
        {
            using (var adapter = createAdapter("select * from " + prmDt.TableName))
            using (var builder = _factory.CreateCommandBuilder())
            {
                builder.DataAdapter = adapter;
                adapter.Update(prmDt);
            }
        }

        public void UpdateMultipleDataTables(DataSet prmDs)
        {
            foreach (DataTable dt in prmDs.Tables)
            {
                UpdateDataTable(dt);
            }
        }

        public void TruncateTable(string prmTableName)
        {
            using (var cmd = createCommand("truncate table " + prmTableName))
            {
                cmd.ExecuteNonQuery();
            }
        }

        public void Dispose()
        {
            _connection.Dispose();
        }

        private DbCommand createCommand(string prmSql)
        {
            var cmd = _connection.CreateCommand();
            // PostgreSQL knows no [bracketed] names: unquoted, they match the schema's lower-case names.
            cmd.CommandText = _isPostgreSql ? Regex.Replace(prmSql, @"\[([^\]]*)\]", "$1") : prmSql;
            return cmd;
        }

        private DbDataAdapter createAdapter(string prmSql)
        {
            var adapter = _factory.CreateDataAdapter();
            adapter.SelectCommand = createCommand(prmSql);
            return adapter;
        }

        private DbCommand createSpCommand(string prmSpName, Dictionary<string, object> prmParams)
        {
            var lstParams = prmParams ?? new Dictionary<string, object>();
            DbCommand cmd;
            if (_isPostgreSql)
            {
                // A procedure is a function there, called with named arguments.
                cmd = createCommand(string.Format("select * from {0}({1})", prmSpName,
                    string.Join(", ", lstParams.Keys.Select(k => k.TrimStart('@') + " => @" + k.TrimStart('@')))));
            }
            else
            {
                cmd = createCommand(prmSpName);
                cmd.CommandType = CommandType.StoredProcedure;
            }
            foreach (var param in lstParams)
            {
                var dbParam = cmd.CreateParameter();
                dbParam.ParameterName = "@" + param.Key.TrimStart('@');
                dbParam.Value = param.Value ?? DBNull.Value;
                cmd.Parameters.Add(dbParam);
            }
            return cmd;
        }
    }
}
