using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.ServiceModel;
using DalraZo.PushGateway;
using PushNotificationService;
using Xunit;

namespace DalraZoPushGateway.Tests
{
    public class clsPushGatewayTests
    {
        private static string freeLocalUrl()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            var port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            return "http://127.0.0.1:" + port + "/PushNotificationService";
        }

        [Fact]
        public void SendPushNotification_ReachesThePushService()
        {
            var url = freeLocalUrl();
            var service = new PushNotificationStandIn();
            var host = PushNotificationStandIn.Open(service, url);
            try
            {
                clsPushGateway.ServiceUrl = url;
                clsPushGateway.SendPushNotification("farmer@example.com", "House 1: high temperature\n");

                var received = service.Received.Single();
                Assert.Equal("farmer@example.com", received.UserId);
                Assert.Equal("House 1: high temperature\n", received.Message);
            }
            finally
            {
                host.Close();
            }
        }

        [Fact]
        public void SendPushNotification_ServiceNotRunning_Throws()
        {
            clsPushGateway.ServiceUrl = freeLocalUrl();
            Assert.ThrowsAny<CommunicationException>(() => clsPushGateway.SendPushNotification("farmer@example.com", "alarm"));
        }
    }
}
