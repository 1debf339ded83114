/*
 * Holds an optional minimum and maximum version bounding where a device-type entry applies.
 */
using System;

namespace SelveMex.Classes
{
    public class clsVersion
    {
        public Version MinVersion { get; set; }

        public Version MaxVersion { get; set; }

        /// <summary>
        /// True when both bounds are null, or both are set with major 0, as with 0.0 and 0.5; a
        /// single null bound gives false.
        /// </summary>
        public bool IsForAllVersions
        {
            get
            {
                if (MinVersion == null && MaxVersion == null)
                    return true;
                else if (MinVersion != null && MaxVersion != null && MinVersion.Major == 0 && MaxVersion.Major == 0)
                {
                    return true;
                }

                return false;
            }
        }
    }
}
