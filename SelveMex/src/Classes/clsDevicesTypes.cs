/*
 * Decides whether one device-type entry of a dashboard parameter applies to a given controller
 * version.
 */
namespace SelveMex.Classes
{
    public class clsDevicesTypes
    {
        public string DeviceTypeName { get; set; }
        public clsVersion Versions { get; set; }

        public bool IsVersionSupported(System.Version prmVersion)
        {
            bool r = true;

            if (this.Versions != null && !this.Versions.IsForAllVersions)
            {
                if (this.Versions.MinVersion != null)
                {
                    if (prmVersion >= this.Versions.MinVersion)
                    {
                        if (this.Versions.MaxVersion != null)
                        {
                            if (prmVersion > this.Versions.MaxVersion)
                            {
                                r = false;
                            }
                        }
                    }
                    else
                    {
                        r = false;
                    }
                }
                else if (this.Versions.MaxVersion != null)
                {
                    if (prmVersion > this.Versions.MaxVersion)
                    {
                        r = false;
                    }
                }
            }

            return r;
        }
    }
}
