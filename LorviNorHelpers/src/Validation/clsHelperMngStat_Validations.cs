using System.Collections.Generic;
using System.IO;
using System.Net.Mail;

namespace LorviNor.Helpers
{
    public class clsHelperMngStat_Validations
    {
        /// <summary>
        /// Checks an e-mail address; a wrong one adds a notification for the field, whose text is prmMessage
        /// (prmIsMessageText true) or the language key prmMessage; TNotification is the caller's notification class.
        /// </summary>
        public static bool ValidateEmail<TNotification>(string prmFieldName, string prmEmail, bool prmIsMessageText, string prmMessage, ref List<TNotification> refLstNotifications)
            where TNotification : Validation.IValidationNotification, new()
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
                refLstNotifications.Add(new TNotification { FieldName = prmFieldName, MessageLanguageKey = prmIsMessageText ? null : prmMessage, Message = prmMessage });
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
