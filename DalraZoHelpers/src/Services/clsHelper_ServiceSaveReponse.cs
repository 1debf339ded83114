/*
 * Carries the result of a service save: the saved object's ID, an optional object handed back, and
 * a list of validation notifications that alone decides isValid.
 */
using System;
using System.Collections.Generic;
using DalraZo.Helpers.Validation;

namespace DalraZo.Helpers.Services
{
    public class clsHelper_ServiceSaveReponse
    {
        public int objID { get; set; }

        // The saved object, where the caller hands it back (clsMngIns_WebDB_WebAppBL.DeAttachFarmFromAccount: the account).
        public object dataObj { get; set; }

        public List<clsValidationNotification> lstValidationNotifications { get; set; }

        public Boolean isValid
        {
            get
            {
                // A null list and an empty list both count as valid; any one notification,
                // whatever it says, makes the response invalid.
                return (lstValidationNotifications == null || lstValidationNotifications.Count == 0);
            }
        }

        public clsHelper_ServiceSaveReponse() { }

        public clsHelper_ServiceSaveReponse(int prmObjID, List<clsValidationNotification> prmLstValidationNotifications)
        {
            this.objID = prmObjID;
            lstValidationNotifications = prmLstValidationNotifications;
        }
    }
}
