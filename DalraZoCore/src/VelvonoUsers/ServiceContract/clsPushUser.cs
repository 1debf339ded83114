/*
 * Push user record. CreatedDT is not nullable, so it reads DateTime.MinValue until set, and
 * isInvalid starts false.
 */
using System;

namespace DalraZo.Core.VelvonoUsers.ServiceContract
{
    public class clsPushUser
    {
        public string EmailAddress { get; set; }
        public string UserDisplayName { get; set; }
        public string ValidatedNativeEmail { get; set; }
        public bool isInvalid { get; set; }
        public DateTime CreatedDT { get; set; }
    }
}
