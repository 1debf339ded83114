/*
 * Critical update contract; UpgradeVersion must equal the manager's version-and-device key.
 */
using LorviNor.Classes;

namespace LorviNor.Interfaces
{
    public interface ICriticalUpgrade
    {
        string UpgradeVersion { get; }

        clsSystemActionResult Execute(clsLorviNorAPI prmLorviNorAPI, clsAvailableUpdate prmSelectedUpdate);
    }
}
