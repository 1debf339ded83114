using System.Linq;
using System.Threading;
using Velvono.Interfaces.Models;
using Xunit;

namespace RNBLEngine.Tests
{
    /// <summary>The engine on the gateway communication service: it takes its houses from the service's list of connected controllers.</summary>
    public class GatewayServiceTests : IClassFixture<GatewayServiceFarm>
    {
        private readonly GatewayServiceFarm m_farm;

        public GatewayServiceTests(GatewayServiceFarm farm)
        {
            m_farm = farm;
        }

        [Fact]
        public void EachConnectedControllerOfTheServiceIsScanned()
        {
            int[] found = null;
            for (int i = 0; i < 300 && (found == null || found.Length < 7); i++, Thread.Sleep(100))
                lock (m_farm.Scan) found = m_farm.Scan.Where(s => s.eScanUpdateType == eScanUpdateType.PING && s.eScanUpdateResult == eScanUpdateResult.PASSED).Select(s => s.intHouseNumber).Distinct().OrderBy(h => h).ToArray();
            // The service lists houses 1 to 4 and 6 to 8 (5 has no folder, 0 no unit.txt), each as DS_CONNECTED.
            Assert.Equal(new[] { 1, 2, 3, 4, 6, 7, 8 }, found);
        }

        [Fact]
        public void AHouseFoundThroughTheServiceGetsReadyAndIsRead()
        {
            // The engine is ready with the houses that loaded, from which the gateway maps its houses.
            Assert.Contains(2, m_farm.SiteControllers.Keys);
            System.Data.DataSet data = m_farm.GetTable(2, 10, out eRNBLResult result);
            Assert.Equal(eRNBLResult.API_SUCCESS, result);
            Assert.Equal(new object[] { "1", "30", "28", "32" }, data.Tables["Data"].Rows[0].ItemArray.Select(v => v.ToString()));
        }
    }
}
