namespace Velvono.Interfaces.Models
{
    public enum eCapacityUnits
    {
        m3h,
        CFM
    }
}
