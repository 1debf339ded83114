// LorviNor copy of the DalraZo.Helpers class of the same name, as the updater's callers name it.
using System.Collections.Generic;

namespace LorviNor.Helpers.Validation
{
    /// <summary>A validation notification, as the validations fill it (LorviNorHelpers's class and DalraZoHelpers's implement it).</summary>
    public interface IValidationNotification
    {
        string FieldName { get; set; }

        string MessageLanguageKey { get; set; }

        string Message { get; set; }
    }

    public class clsValidationNotification : IValidationNotification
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
