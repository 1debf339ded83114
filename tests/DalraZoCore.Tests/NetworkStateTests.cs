using DalraZo.Core;
using Xunit;

namespace DalraZoCore.Tests
{
    public class NetworkStateTests
    {
        [Fact]
        public void WebCommunicationStaysOnWithoutACellularNetwork()
        {
            if (clsRNBLAPI_Gateway.CommandHelpers == null)
                clsRNBLAPI_Gateway.CommandHelpers = new clsMngIns_CommandHelpers(null);
            clsRNBLAPI_Gateway.CommandHelpers.GatewayInfo = new clsGatewayInfo { IsDisableWebCommunicationOnCellularMode = true };

            Assert.False(clsRNBLAPI_Gateway.CommandHelpers.GatewayInfo.IsWebCommunicationDisabled);
            Assert.True(DalraZo.Core.Collect.clsMngStat_NetworkStateHandler.IsInitialized);
        }
    }
}
