namespace DalraZo.Contract.Enums
{
    /// <summary>The kind of SignalR client, sent as the "SignalRClientType" query value (DalraZoGatewayBL) and read by the web's hub logging (DalraZoWebAppBL).</summary>
    public enum eSignalRClientType
    {
        Unknown = 0,
        CmdClient,
        UserOnGateway,
        InterToUserOnGateway,
        FarmGateway,
        Gateway = FarmGateway
    }
}
