namespace DalraZo.PushGateway.PushNotificationCommServiceClient {
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(ConfigurationName="PushNotificationCommServiceClient.IPushNotificationsCommunicationService")]
    public interface IPushNotificationsCommunicationService {

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IPushNotificationsCommunicationService/QueuePushNotificationsCam" +
            "paign", ReplyAction="http://tempuri.org/IPushNotificationsCommunicationService/QueuePushNotificationsC" +
            "ampaignResponse")]
        ServiceResponseBase QueuePushNotificationsCampaign(QueuePushNotificationsCampaignRequest pRequest);

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IPushNotificationsCommunicationService/QueuePushNotificationsCam" +
            "paign", ReplyAction="http://tempuri.org/IPushNotificationsCommunicationService/QueuePushNotificationsC" +
            "ampaignResponse")]
        System.Threading.Tasks.Task<ServiceResponseBase> QueuePushNotificationsCampaignAsync(QueuePushNotificationsCampaignRequest pRequest);

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IPushNotificationsCommunicationService/GetCampaigns", ReplyAction="http://tempuri.org/IPushNotificationsCommunicationService/GetCampaignsResponse")]
        GetCampaignsResponse GetCampaigns(GetCampaignsRequest pRequest);

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IPushNotificationsCommunicationService/GetCampaigns", ReplyAction="http://tempuri.org/IPushNotificationsCommunicationService/GetCampaignsResponse")]
        System.Threading.Tasks.Task<GetCampaignsResponse> GetCampaignsAsync(GetCampaignsRequest pRequest);

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IPushNotificationsCommunicationService/QueuePushNotificationsTok" +
            "en", ReplyAction="http://tempuri.org/IPushNotificationsCommunicationService/QueuePushNotificationsT" +
            "okenResponse")]
        ServiceResponseBase QueuePushNotificationsToken(QueuePushNotificationsTokenRequest pRequest);

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IPushNotificationsCommunicationService/QueuePushNotificationsTok" +
            "en", ReplyAction="http://tempuri.org/IPushNotificationsCommunicationService/QueuePushNotificationsT" +
            "okenResponse")]
        System.Threading.Tasks.Task<ServiceResponseBase> QueuePushNotificationsTokenAsync(QueuePushNotificationsTokenRequest pRequest);

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IPushNotificationsCommunicationService/QueuePushNotificationsUse" +
            "rId", ReplyAction="http://tempuri.org/IPushNotificationsCommunicationService/QueuePushNotificationsU" +
            "serIdResponse")]
        ServiceResponseBase QueuePushNotificationsUserId(QueuePushNotificationsUserIdRequest pRequest);

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IPushNotificationsCommunicationService/QueuePushNotificationsUse" +
            "rId", ReplyAction="http://tempuri.org/IPushNotificationsCommunicationService/QueuePushNotificationsU" +
            "serIdResponse")]
        System.Threading.Tasks.Task<ServiceResponseBase> QueuePushNotificationsUserIdAsync(QueuePushNotificationsUserIdRequest pRequest);
    }
}
