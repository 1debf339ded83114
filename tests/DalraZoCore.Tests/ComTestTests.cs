using System.IO;
using DalraZo.Contract;
using DalraZo.Core;
using Velvono.Interfaces.Models;
using Xunit;

namespace DalraZoCore.Tests
{
    public class ComTestTests
    {
        [Fact]
        public void TheComTestFindsTheControllerOnTheLine()
        {
            using (var line = new ControllerLine())
            {
                clsMngStat_AppSettings.RNBLWorkingFolder = Path.Combine(line.Folder, "rnbl");
                clsMngStat_AppSettings.MaxWaitForRunComTestRequestInSeconds = 60;
                clsMngStat_AppSettings.ThreadSleepMilliseconds = 50;

                clsComTestResult result = clsRNBLAPI_Gateway.RunComTest(line.HostPty);

                Assert.Equal(eComTestResult.Com_Port_Status_OK, result.ComTestResult);
            }
        }
    }
}
