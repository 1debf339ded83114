// The validations under the name the DalraZo callers use: the LorviNor.Helpers class of the same name does the work.
using System.Collections.Generic;

namespace DalraZo.Helpers
{
    public class clsHelperMngStat_Validations : LorviNor.Helpers.clsHelperMngStat_Validations
    {
        /// <summary>Checks that a value is given; an empty one adds a notification for the field with the language key.</summary>
        public static bool ValidateMandatoryString(string prmFieldName, string prmValue, string prmMessageLanguageKey, ref List<Validation.clsValidationNotification> refLstNotifications)
        {
            bool lIsValid = !string.IsNullOrWhiteSpace(prmValue);
            if (!lIsValid)
            {
                refLstNotifications.Add(new Validation.clsValidationNotification(prmFieldName, prmMessageLanguageKey));
            }
            return lIsValid;
        }
    }
}
