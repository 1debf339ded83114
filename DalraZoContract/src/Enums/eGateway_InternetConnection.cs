namespace DalraZo.Contract.Enums
{
    public enum eGateway_InternetConnection
    {
        NoConnectionToWeb = 0,
        Connected,
        // The gateway's code names the connected state four ways.
        Online = Connected,
        ServerCommunication,
        SignalR = Connected,
        Wired = Connected
    }
}
