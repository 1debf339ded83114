/*
 * Holds the criteria for an admin user search: names, last-connection and registration ranges kept
 * as strings, and a nullable active flag.
 */
namespace DalraZo.Core.Admin.AdminUsers
{
    public class clsAdminUsers_Filter
    {
        public string FarmName { get; set; }
        public string AccountName { get; set; }
        public string Username { get; set; }
        public string LastConnection_From { get; set; }
        public string LastConnection_To { get; set; }
        public string LastRegistration_From { get; set; }
        public string LastRegistration_To { get; set; }
        public bool? IsActive { get; set; }
    }
}
