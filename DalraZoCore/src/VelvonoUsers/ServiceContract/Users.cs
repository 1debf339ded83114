/*
 * Plain user record. IsActive is held as a string rather than a bool, and the nullable dates stay
 * null when not set. clsAccountActiveUser extends this type.
 */
using System;

namespace DalraZo.Core.VelvonoUsers.ServiceContract
{
    public class Users
    {
        public int ID { get; set; }
        public string FirstName { get; set; }
        public string LastName { get; set; }
        public string Email { get; set; }
        public string Username { get; set; }
        public string IsActive { get; set; }
        public DateTime? RegisteredDate { get; set; }
        public bool AcceptedLicence { get; set; }
        public DateTime? AcceptedLicenceDT { get; set; }
        public string DisplayName { get; set; }
        public string PhoneNumber { get; set; }
        public DateTime? NativeAppLastLoginDT { get; set; }
    }
}
