using System;
using System.IO;
using System.Linq;
using DalraZo.Contract;
using DalraZo.Contract.Enums;
using DalraZo.GatewayBL;
using Npgsql;
using DalraZo.Core;
using Xunit;

namespace DalraZoCore.Tests
{
    public class LogTests
    {
        [Fact]
        public void AnExceptionIsWrittenToTheLogFile()
        {
            string folder = Path.Combine(Path.GetTempPath(), "dalrazo_log_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            clsMngStat_AppSettings.LogFileName = Path.Combine(folder, "site.txt");
            var log = new clsMngIns_Log();
            log.Init();

            log.AddExceptionMessageToLog(new InvalidOperationException("controller not answering"), "clsRNBLAPI_Gateway.InitController");
            log.Flush();

            string written = string.Concat(Directory.GetFiles(folder, "site*.txt").Select(File.ReadAllText));
            Assert.Contains("controller not answering", written);
            Assert.Contains("clsRNBLAPI_Gateway.InitController", written);
            Directory.Delete(folder, true);
        }

        [Fact]
        public void OnTheGatewayAnExceptionIsWrittenToTheDatabaseAndReadBackAsAnEventLogPage()
        {
            // the PostgreSQL database that stands in for SQL Server (stubs/sqlserver-postgres, started by .ci/run), its schema laid anew
            string connectionString = Environment.GetEnvironmentVariable("FARM_DB_CONNECTION") ?? "Provider=Npgsql;Host=127.0.0.1;Port=5432;Database=farm;Username=farm;Password=farm";
            var dir = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);
            while (!Directory.Exists(Path.Combine(dir.FullName, "stubs"))) dir = dir.Parent;
            using (var conn = (NpgsqlConnection)DalraZo.Helpers.Data.clsHelperMngIns_AdoDataSet.CreateConnection(connectionString))
            using (var cmd = new NpgsqlCommand(File.ReadAllText(Path.Combine(dir.FullName, "stubs", "sqlserver-postgres", "schema.sql")), conn))
            {
                conn.Open();
                cmd.ExecuteNonQuery();
            }
            eRuntimeModes runtimeMode = clsMngStat_AppSettings.RuntimeMode;
            clsMngStat_AppSettings.RuntimeMode = eRuntimeModes.Gateway;
            clsMngStat_AppSettings.ConnectionString = connectionString;
            clsMngStat_AppSettings.GatewayDBConnectionString = connectionString;
            clsMngStat_AppSettings.LogFileName = Path.Combine(Path.GetTempPath(), "dalrazo_server_log.txt");
            try
            {
                var log = new clsMngIns_Log();
                log.Init();
                log.SetMainLogger();
                log.AddExceptionMessageToLog(new InvalidOperationException("controller not answering"), "clsRNBLAPI_Gateway.InitController");
                log.Flush();

                clsResponsePageData page = clsMngStat_GatewayDB.GetLogEvents(1, 10, null, null, null, null, null, -1, (int)eLogActionType.ExceptionOccur, null, null, "en");

                Assert.Equal(1, page.TotalRows);
                Assert.Contains("controller not answering", page.PageDataTable.Rows[0]["ExceptionAllString"].ToString());
                Assert.Equal(0, clsMngStat_GatewayDB.GetLogEvents(1, 10, null, null, null, null, null, -1, (int)eLogActionType.General, null, null, "en").TotalRows);
            }
            finally
            {
                clsMngStat_AppSettings.RuntimeMode = runtimeMode;
            }
        }
    }
}
