using System;
using System.IO;
using System.Linq;
using DalraZo.Contract;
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
    }
}
