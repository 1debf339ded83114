using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using DalraZo.Helpers.Data;
using DalraZo.Helpers.Logger;
using Xunit;

namespace DalraZoHelpers.Tests
{
    [Collection("PostgreSQL")]
    public class ImportLogTests
    {
        private readonly string _connStr;

        public ImportLogTests(PostgreSqlFixture prmFixture)
        {
            _connStr = prmFixture.ConnectionString;
        }

        private static string line(DateTime prmTime, string prmMessage)
        {
            return string.Format("<F>TimeStamp<V>{0}<F>MessageType<V>Info<F>InfoMessage<V>{1}<L>\r\n", prmTime.ToString(clsMngIns_ImportLog.TimeStampFormat), prmMessage);
        }

        private static string writeLogFiles()
        {
            var folder = Path.Combine(Path.GetTempPath(), "logs_" + Path.GetRandomFileName());
            Directory.CreateDirectory(folder);
            var t = new DateTime(2024, 5, 1, 10, 0, 0);
            var hebrew = Encoding.GetEncoding(1255);
            File.WriteAllText(Path.Combine(folder, "gateway.txt"), line(t.AddSeconds(3), "gateway third") + line(t.AddSeconds(1), "gateway first"), hebrew);
            File.WriteAllText(Path.Combine(folder, "web.txt"), line(t.AddSeconds(2), "web second \u05e9\u05dc\u05d5\u05dd"), hebrew);
            return folder;
        }

        [Fact]
        public void LogFilesAreMergedInTimeOrder()
        {
            var import = new clsMngIns_ImportLog();
            import.LoadFiles(writeLogFiles(), "<F>", "<V>", "<L>", false, false, null, "Log", eLogView_OredrByType.LocalTimeStamp);

            Assert.Equal(new[] { "gateway first", "web second \u05e9\u05dc\u05d5\u05dd", "gateway third" },
                import.OutDtLog.AsEnumerable().Select(r => (string)r["InfoMessage"]).ToArray());
            Assert.Equal(new[] { 1, 2, 3 }, import.OutDtLog.AsEnumerable().Select(r => (int)r["LogEventID"]).ToArray());
            Assert.Equal("01/05/2024 10:00:02.0000", import.OutDtLog.Rows[1]["TimeStampStr"]);

            // a web log whose request lines name the gateway's connection only, not the gateway
            var folder = Path.Combine(Path.GetTempPath(), "logs_" + Path.GetRandomFileName());
            Directory.CreateDirectory(folder);
            File.WriteAllText(Path.Combine(folder, "web.txt"), line(new DateTime(2024, 5, 1), "request").Replace("<L>", "<F>SignalR_Request_GatewayConnectionId<V>c-1<L>"));
            import.LoadFiles(folder, "<F>", "<V>", "<L>", false, false, null, "Log", eLogView_OredrByType.LocalTimeStamp);
            Assert.Equal("c-1", import.OutDtLog.Rows[0]["Union_GatewaySignalRConnectionId"]);
        }

        [Fact]
        public void LogFilesAreSavedToTheLogTable()
        {
            var import = new clsMngIns_ImportLog();
            import.LoadFiles(writeLogFiles(), "<F>", "<V>", "<L>", true, true, _connStr, "VelvonoWeb.tb_Log", eLogView_OredrByType.LocalTimeStamp);

            using (var ado = new clsHelperMngIns_AdoDataSet(_connStr))
            {
                var dt = ado.FillDataTable("select \"InfoMessage\" from VelvonoWeb.tb_Log order by \"TimeStamp\"");
                Assert.Equal(new[] { "gateway first", "web second \u05e9\u05dc\u05d5\u05dd", "gateway third" }, dt.AsEnumerable().Select(r => (string)r[0]).ToArray());
            }
        }

        [Fact]
        public void MissingFolderAndBadConnectionAreRefused()
        {
            var import = new clsMngIns_ImportLog();
            Assert.Throws<Exception>(() => import.LoadFiles("/no/such/folder", "<F>", "<V>", "<L>", false, false, null, "Log", eLogView_OredrByType.None));
            var ex = Assert.Throws<Exception>(() => import.LoadFiles(writeLogFiles(), "<F>", "<V>", "<L>", true, false, _connStr.Replace("Password=", "Password=wrong"), "VelvonoWeb.tb_Log", eLogView_OredrByType.None));
            Assert.Equal("Connection String Failed", ex.Message);
        }
    }
}
