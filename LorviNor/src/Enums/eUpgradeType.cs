/*
 * Kind of upgrade; None through Reinstall are 0 to 3, and CriticalUpdate is 99.
 */
namespace LorviNor.Enums
{
    public enum eUpgradeType
    {
        None=0 ,
        Upgrade ,
        Downgrade ,
        Reinstall,
        CriticalUpdate=99
    }
}
