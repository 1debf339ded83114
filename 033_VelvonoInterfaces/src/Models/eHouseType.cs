namespace Velvono.Interfaces.Models
{
    public enum eHouseType
    {
        Birds=0,
        Pigs,
        Unknwon = 3,
        PEG,
        Family
    }
}
