/*
 * Holds no state or behavior; its constructor does nothing.
 */
namespace LorviNor.ComboxUpgrades.Versions
{
    internal class clsComboxUpgrade_Version_1_0_1
    {
        public clsComboxUpgrade_Version_1_0_1()
        {

        }
    }
}
