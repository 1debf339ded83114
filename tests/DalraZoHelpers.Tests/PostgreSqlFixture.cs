using System;
using System.IO;
using Npgsql;
using Xunit;

namespace DalraZoHelpers.Tests
{
    /// <summary>
    /// The PostgreSQL database that stands in for SQL Server (.ci/run starts it): the connection string comes from
    /// FARM_DB_CONNECTION, else the local test database; the schema of stubs/sqlserver-postgres is laid anew.
    /// </summary>
    public class PostgreSqlFixture
    {
        public string ConnectionString { get; private set; }

        public PostgreSqlFixture()
        {
            ConnectionString = Environment.GetEnvironmentVariable("FARM_DB_CONNECTION")
                ?? "Provider=Npgsql;Host=127.0.0.1;Port=5432;Database=farm;Username=farm;Password=farm";
            var dir = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);
            while (!Directory.Exists(Path.Combine(dir.FullName, "stubs")))
            {
                dir = dir.Parent;
            }
            var schema = File.ReadAllText(Path.Combine(dir.FullName, "stubs", "sqlserver-postgres", "schema.sql"));
            using (var conn = (NpgsqlConnection)DalraZo.Helpers.Data.clsHelperMngIns_AdoDataSet.CreateConnection(ConnectionString))
            {
                conn.Open();
                using (var cmd = new NpgsqlCommand(schema, conn))
                {
                    cmd.ExecuteNonQuery();
                }
            }
        }
    }

    [CollectionDefinition("PostgreSQL")]
    public class PostgreSqlCollection : ICollectionFixture<PostgreSqlFixture>
    {
    }
}
