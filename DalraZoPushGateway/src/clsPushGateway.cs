using System;
using System.Configuration;
using System.ServiceModel;
using DalraZo.PushGateway.PushNotificationCommServiceClient;

namespace DalraZo.PushGateway
{
    /// <summary>
    /// Sends a push notification to a user through the push-notification communication service.
    /// </summary>
    public static class clsPushGateway
    {
        /// <summary>
        /// Address of the push-notification service (appSettings "PushNotificationServiceUrl" of the host's config).
        /// </summary>
        public static string ServiceUrl { get; set; } = ConfigurationManager.AppSettings["PushNotificationServiceUrl"];

        /// <summary>
        /// Queues <paramref name="prmMessage"/> for the user identified by <paramref name="prmUserEmail"/>.
        /// </summary>
        public static void SendPushNotification(string prmUserEmail, string prmMessage)
        {
            if (string.IsNullOrEmpty(ServiceUrl))
            {
                throw new InvalidOperationException("PushNotificationServiceUrl is not set");
            }

            var client = new PushNotificationsCommunicationServiceClient(new BasicHttpBinding(), new EndpointAddress(ServiceUrl));
            try
            {
                var response = client.QueuePushNotificationsUserId(new QueuePushNotificationsUserIdRequest { UserId = prmUserEmail, Message = prmMessage });
                client.Close();

                if (response == null || !response.IsSuccess)
                {
                    throw new InvalidOperationException("Push notification refused: " + response?.ErrorMessage);
                }
            }
            catch (CommunicationException)
            {
                client.Abort();
                throw;
            }
            catch (TimeoutException)
            {
                client.Abort();
                throw;
            }
        }
    }
}
