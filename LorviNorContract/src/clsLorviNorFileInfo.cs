/*
 * Groups a package file name with its parsed version, its VersionInfo contents and the matching
 * online upgrade entry.
 */
namespace LorviNor.Contract
{
    public class clsLorviNorFileInfo
    {
        public clsCurrentSystemVersion VersionInfo { get; set; }
        public System.Version Version { get; set; }
        public string FileName { get; set; }
        public clsAvailableOnlineLorviNor OnlineUpgradeInfo { get; set; }
    }
}
