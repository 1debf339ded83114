namespace DalraZo.Contract.Enums
{
    public enum eGateway_InternetConnection
    {
        NoConnectionToWeb = 0,
        Connected,
        Online,
        ServerCommunication,
        SignalR,
        Wired
    }
}
