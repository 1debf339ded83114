/*
 * Holds search criteria for farms: the nullable dates and IsConnected can be left without a value,
 * while DealerID and UserID are plain ints that default to zero.
 */
using System;

namespace DalraZo.Core.Admin.Farms
{
    public class clsAdminFarms_Filter
    {
        public string Guid { get; set; }
        public string AliasName { get; set; }
        /// <summary>
        /// Each From/To pair holds the two ends of a date range for one event kind: connection,
        /// disconnect or registration.
        /// </summary>
        public DateTime? LastConnection_From { get; set; }
        public DateTime? LastConnection_To { get; set; }
        public DateTime? LastDisconnect_From { get; set; }
        public DateTime? LastDisconnect_To { get; set; }
        public DateTime? LastRegistration_From { get; set; }
        public DateTime? LastRegistration_To { get; set; }
        public string AccountName { get; set; }
        public string Username { get; set; }
        public string VersionNumber { get; set; }
        public bool? IsConnected { get; set; }
        public int DealerID { get; set; }
        public int UserID { get; set; }
    }
}
