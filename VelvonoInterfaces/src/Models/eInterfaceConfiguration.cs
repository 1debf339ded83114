namespace Velvono.Interfaces.Models
{
    public enum eInterfaceConfiguration
    {
        TOUCH = 0,
        VELVONO_NET,
        None = 2,
        // The gateway's farm engine (DalraZoCore): a Velvono.NET site, the configuration the engine readies a farm for.
        Unique = VELVONO_NET,
        Gateway = 4
    }
}
