// DalraZo copy of the LorviNor.Helpers class of the same name (038), as the DalraZo callers name it.
using System.Collections.Generic;
using System.IO;
using System.Net.Mail;

namespace DalraZo.Helpers
{
    public class clsHelperMngStat_Validations
    {
        /// <summary>
        /// Checks an e-mail address; a wrong one adds a notification for the field, whose text is prmMessage
        /// (prmIsMessageText true) or the language key prmMessage.
        /// </summary>
        public static bool ValidateEmail(string prmFieldName, string prmEmail, bool prmIsMessageText, string prmMessage, ref List<Validation.clsValidationNotification> refLstNotifications)
        {
            bool lIsValid;
            try
            {
                lIsValid = !string.IsNullOrWhiteSpace(prmEmail) && new MailAddress(prmEmail).Address == prmEmail;
            }
            catch (System.FormatException)
            {
                lIsValid = false;
            }
            if (!lIsValid)
            {
                var lNotification = new Validation.clsValidationNotification(prmFieldName, prmIsMessageText ? null : prmMessage);
                lNotification.Message = prmMessage;
                refLstNotifications.Add(lNotification);
            }
            return lIsValid;
        }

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

        /// <summary>Moves a path of drive C: to drive D: where the machine has a drive D:.</summary>
        public static string ChangePathToDriveDIfExists(string prmPath)
        {
            if (!string.IsNullOrEmpty(prmPath) && prmPath.StartsWith("C:", System.StringComparison.OrdinalIgnoreCase) && Directory.Exists("D:\\"))
            {
                return "D" + prmPath.Substring(1);
            }
            return prmPath;
        }
    }
}
