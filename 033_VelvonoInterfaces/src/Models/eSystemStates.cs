namespace Velvono.Interfaces.Models
{
    public enum eSystemStates
    {
        Connecting = 0,
        Connected,
        ConnectedANDStartSearch,
        Searching,
        Loading,
        HouseFound,
        HouseNotFound,
        Ready,
        ReadyEmptySite,
        Shutdown,
        ScanTimeout   ,              
        BackgroundConnecting,
        BackgroundReady

    }
}
