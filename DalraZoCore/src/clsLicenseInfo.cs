using System;

namespace DalraZo.Core
{
    public class clsLicenseInfo
    {
        public string LicenseKey { get; set; }
        public DateTime EffectiveDT { get; set; }
        public DateTime ExpirationDT { get; set; }
    }
}
