// LorviNor copy of the DalraZo.Helpers class of the same name (042), as the updater's callers name it.
using System.Collections.Generic;

namespace LorviNor.Helpers.Validation
{
    public class clsValidationNotification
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
            this.Message = prmMessageLanguageKey;
        }
    }
}
