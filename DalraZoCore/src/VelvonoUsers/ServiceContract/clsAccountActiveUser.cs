/*
 * Extends Users with account-level details: the account display name, access type, audit stamps
 * with the last updater's name, and three bool flags, IsDeleted, IsUpdated and IsAdded, that all
 * start false.
 */
using System;

namespace DalraZo.Core.VelvonoUsers.ServiceContract
{
    public class clsAccountActiveUser : Users
    {
        public string AccountDisplayName { get; set; }
        public int AccessTypeID { get; set; }

        public DateTime CreatedDT { get; set; }
        public int CreatedUserID { get; set; }
        public DateTime LastUpdatedDT { get; set; }
        public int LastUpdatedUserID { get; set; }
        public string LastUpdatedUserID_Name { get; set; }
        public bool IsDeleted { get; set; }
        public bool IsUpdated { get; set; }
        public bool IsAdded { get; set; }
    }
}
