/*
 * Identifies the systems a version covers, as listed in ISystemVersion.LstSystems.
 */
namespace LorviNor.Enums
{
    public enum eSystems
    {
        WebApp = 1,
        Parser = 2,
        Communicator2 = 3,
        Alarm = 4
    }
}
