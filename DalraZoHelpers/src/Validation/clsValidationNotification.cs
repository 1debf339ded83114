/*
 * Holds one validation message for a field: a language key, the message text and a dictionary of
 * string parameters.
 */
using System.Collections.Generic;

namespace DalraZo.Helpers.Validation
{
    public class clsValidationNotification : LorviNor.Helpers.Validation.IValidationNotification
    {
        public string FieldName { get; set; }

        public string MessageLanguageKey { get; set; }

        public string Message { get; set; }

        public Dictionary<string, string> DicParams { get; set; }

        public clsValidationNotification()
        {
            this.DicParams = new Dictionary<string, string>();
        }

        public clsValidationNotification(string prmFieldName, string prmMessageLanguageKey)
            : this()
        {
            this.FieldName = prmFieldName;
            this.MessageLanguageKey = prmMessageLanguageKey;
            // Message starts as the key itself until something replaces it, and the chained
            // default constructor has already created DicParams.
            this.Message = prmMessageLanguageKey;
        }
    }
}
