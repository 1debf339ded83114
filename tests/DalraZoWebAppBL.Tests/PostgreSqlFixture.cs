using System;
using System.IO;
using Npgsql;
using Xunit;

namespace DalraZoWebAppBL.Tests
{
    /// <summary>
    /// The PostgreSQL database that stands in for SQL Server (.ci/run starts it): the connection string comes from
    /// FARM_WEBAPP_DB_CONNECTION, else this project's own local test database (other test projects lay the shared one
    /// anew at the same time); stubs/sqlserver-postgres's schema.sql and webapp.sql are laid anew.
    /// </summary>
    public class PostgreSqlFixture
    {
        public string ConnectionString { get; private set; }

        public PostgreSqlFixture()
        {
            ConnectionString = Environment.GetEnvironmentVariable("FARM_WEBAPP_DB_CONNECTION")
                ?? "Provider=Npgsql;Host=127.0.0.1;Port=5432;Database=farm_webapp;Username=farm;Password=farm";
            var dir = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);
            while (!Directory.Exists(Path.Combine(dir.FullName, "stubs")))
            {
                dir = dir.Parent;
            }
            using (var conn = (NpgsqlConnection)DalraZo.Helpers.Data.clsHelperMngIns_AdoDataSet.CreateConnection(ConnectionString))
            {
                conn.Open();
                foreach (var file in new[] { "schema.sql", "webapp.sql" })
                {
                    using (var cmd = new NpgsqlCommand(File.ReadAllText(Path.Combine(dir.FullName, "stubs", "sqlserver-postgres", file)), conn))
                    {
                        cmd.ExecuteNonQuery();
                    }
                }
            }
        }
    }

    [CollectionDefinition("PostgreSQL")]
    public class PostgreSqlCollection : ICollectionFixture<PostgreSqlFixture>
    {
    }
}
