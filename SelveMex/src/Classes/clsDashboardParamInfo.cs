/*
 * Describes one dashboard parameter: its group, unit, position, display name and tags, the device
 * types and versions it applies to, and the runtime data and room number set later. The
 * fast-dashboard flag is kept as the tag "RelatedToFastDashboard" rather than as a field, and
 * IsRelatedToFastScreen reads it back.
 */
using SelveMex.Enums;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelveMex.Classes
{
    public class clsDashboardParamInfo
    {
        public string ParameterName { get; set; }
        public Dictionary<string, clsDevicesTypes> DicDeviceTypes { get; set; }
        public string Description { get; set; }
        public string ParameterDisplayName { get; set; }

        public List<string> Tags { get; set; }
        public string GroupName { get; set; }
        public string DeviceGroupName { get; set; }
        public string UnitType { get; set; }
        public string Category { get; set; }
        public string Position { get; set; }
        public object Value { get; set; }
        public object ParameterData { get; set; }
        
        public object RoomNumber { get; set; }
        
        public eDisplayStatus DisplayStatus { get; set; }
        
        /// <summary>
        /// True only when Tags holds the exact string "RelatedToFastDashboard"; the match is
        /// case-sensitive and needs Tags to be non-null.
        /// </summary>
        public bool IsRelatedToFastScreen
        {
            get
            {
                bool r = false;

                if (Tags.Contains("RelatedToFastDashboard"))
                    r = true;

                return r;
            }
        }

        /// <summary>
        /// Json.NET uses a public parameterless constructor when one exists, so properties absent
        /// from the JSON keep these values: empty collections and a visible status.
        /// </summary>
        public clsDashboardParamInfo()
        {
            DicDeviceTypes = new Dictionary<string, clsDevicesTypes>();
            Tags = new List<string>();

            DisplayStatus = eDisplayStatus.eShowParameter;
        }

        /// <summary>
        /// Turns prmIsFastParameter into the fast-dashboard tag; DicDeviceTypes stays empty, so a
        /// parameter built here matches no controller family in the manager's filter.
        /// </summary>
        public clsDashboardParamInfo(string prmParameterName, string prmGroupName, string prmUnitType, string prmCatagory, string prmPosition, bool prmIsFastParameter, eDisplayStatus prmDisplayStatus)
        {
            DicDeviceTypes = new Dictionary<string, clsDevicesTypes>();
            Tags = new List<string>();

            ParameterName = prmParameterName;
            GroupName = prmGroupName;
            UnitType = prmUnitType;
            Category = prmCatagory;
            Position = prmPosition;
            
            if (prmIsFastParameter == true)
            {
                Tags.Add("RelatedToFastDashboard");
            }

            DisplayStatus = prmDisplayStatus;
        }
    }
}
