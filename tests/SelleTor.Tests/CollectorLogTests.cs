using System;
using System.IO;
using log4net;
using log4net.Config;
using Xunit;

namespace SelleTor.Tests
{
    public class CollectorLogTests
    {
        [Fact]
        public void CollectorLogMovesIntoTheWorkingFolder()
        {
            XmlConfigurator.Configure(new FileInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SelleTor.log4net.config")));
            string workingFolder = TestData.NewFolder();
            Directory.CreateDirectory(Path.Combine(workingFolder, "Logs"));

            Globals.SetLoggerPath(workingFolder);
            LogManager.GetLogger("SelleTor").Info("collection started for house 3");
            LogManager.Shutdown();

            Assert.Contains("collection started for house 3", File.ReadAllText(Path.Combine(workingFolder, "Logs", "HistoryCollector.log")));
        }
    }
}
