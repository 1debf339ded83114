/*
 * Holds settings as mutable auto-properties with no validation or initializers, so each value is
 * whatever a caller assigns.
 */
using System;
using DalraZo.Contract.VelvonoUsers.Enums;

namespace DalraZo.WebAppBL.VelvonoUsers.ManageUsers
{


    public class clsUserManagementSettings
    {
        public String ConnectionString { get; set; }
        public String SystemFromEmailAddress { get; set; }
        public String SmtpServerName { get; set; }
        /// <summary>
        /// Left unset, this is zero and EnableSSL is false, the value-type defaults; the string
        /// properties stay null.
        /// </summary>
        public int SmtpPort { get; set; }
        public bool EnableSSL { get; set; }
        public String CredentialUserName { get; set; }
        public String CredentialPassword { get; set; }
        public String AdminBCC { get; set; }

        public eSystemType SystemType { get; set; }
    }

}
