namespace Velvono.Interfaces.Models
{
    public enum eInterfaceConfiguration
    {
        TOUCH = 0,
        VELVONO_NET,
        None = 2,
        Unique,
        Gateway
    }
}
