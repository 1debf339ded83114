// Stand-in for the push-notification communication service, a server that can't be had here.
// A plain WCF host (basicHttpBinding) on 127.0.0.1 that answers QueuePushNotificationsUserId, the
// one operation the project calls, and keeps every notification it receives.
using System;
using System.Collections.Concurrent;
using System.ServiceModel;
using DalraZo.PushGateway.PushNotificationCommServiceClient;

namespace PushNotificationService
{
    [ServiceContract(Name = "IPushNotificationsCommunicationService", Namespace = "http://tempuri.org/")]
    public interface IPushNotificationsCommunicationService
    {
        [OperationContract]
        ServiceResponseBase QueuePushNotificationsUserId(QueuePushNotificationsUserIdRequest pRequest);
    }

    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single)]
    public class PushNotificationStandIn : IPushNotificationsCommunicationService
    {
        /// <summary>The notifications received, in order.</summary>
        public ConcurrentQueue<QueuePushNotificationsUserIdRequest> Received { get; } = new ConcurrentQueue<QueuePushNotificationsUserIdRequest>();

        public ServiceResponseBase QueuePushNotificationsUserId(QueuePushNotificationsUserIdRequest pRequest)
        {
            if (pRequest == null || string.IsNullOrEmpty(pRequest.UserId))
            {
                return new ServiceResponseBase { IsSuccess = false, ErrorMessage = "No user id" };
            }
            Received.Enqueue(pRequest);
            Console.WriteLine("push to {0}: {1}", pRequest.UserId, pRequest.Message);
            return new ServiceResponseBase { IsSuccess = true };
        }

        /// <summary>Opens a host for <paramref name="service"/> on <paramref name="url"/>.</summary>
        public static ServiceHost Open(PushNotificationStandIn service, string url)
        {
            var host = new ServiceHost(service, new Uri(url));
            host.AddServiceEndpoint(typeof(IPushNotificationsCommunicationService), new BasicHttpBinding(), "");
            host.Open();
            return host;
        }

        /// <summary>mono PushNotificationService.exe [url], default http://127.0.0.1:8733/PushNotificationService</summary>
        public static void Main(string[] args)
        {
            var url = args.Length > 0 ? args[0] : "http://127.0.0.1:8733/PushNotificationService";
            using (var host = Open(new PushNotificationStandIn(), url))
            {
                Console.WriteLine("Push notification stand-in listening on " + url);
                System.Threading.Thread.Sleep(System.Threading.Timeout.Infinite);
            }
        }
    }
}
