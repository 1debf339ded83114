using System.Runtime.Serialization;
using System.ServiceModel;
using System.ServiceModel.Channels;

namespace DalraZo.PushGateway.PushNotificationCommServiceClient {

    [DataContract]
    public class ServiceResponseBase {
        [DataMember] public bool IsSuccess { get; set; }
        [DataMember] public string ErrorMessage { get; set; }
    }

    [DataContract]
    public class QueuePushNotificationsUserIdRequest {
        [DataMember] public string UserId { get; set; }
        [DataMember] public string Message { get; set; }
    }

    [DataContract]
    public class QueuePushNotificationsTokenRequest { }

    [DataContract]
    public class QueuePushNotificationsCampaignRequest { }

    [DataContract]
    public class GetCampaignsRequest { }

    [DataContract]
    public class GetCampaignsResponse : ServiceResponseBase { }

    public partial class PushNotificationsCommunicationServiceClient : ClientBase<IPushNotificationsCommunicationService> {

        public PushNotificationsCommunicationServiceClient(Binding binding, EndpointAddress remoteAddress) :
                base(binding, remoteAddress) {
        }

        public ServiceResponseBase QueuePushNotificationsUserId(QueuePushNotificationsUserIdRequest pRequest) {
            return Channel.QueuePushNotificationsUserId(pRequest);
        }
    }
}
