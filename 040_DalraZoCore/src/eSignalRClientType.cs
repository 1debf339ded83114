namespace DalraZo.Contract.Enums
{
    /// <summary>The kind of SignalR client, sent as the "SignalRClientType" query value (041) and read by the web's hub logging (044).</summary>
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
