/*
 * House types; PigsHouses aliases Pigs at 1, and no member takes value 2.
 */
namespace Velvono.Interfaces.Models
{
    public enum eHouseType
    {
        Birds=0,
        Pigs,
        PigsHouses = Pigs,
        Unknwon = 3,
        PEG,
        Family
    }
}
