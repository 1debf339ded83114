using System;

namespace LorviNor.Contract
{
    public class clsLorviNorVersionInfo
    {
        public string Version { get; set; }
        public DateTime UpgradeDT { get; set; }
    }
}
