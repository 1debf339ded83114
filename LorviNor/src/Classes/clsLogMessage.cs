/*
 * Carries a language key for a user-facing log message, plus optional named parameters, a status
 * and technical details. Every constructor chains down to the one-argument form that sets the key.
 */
using LorviNor.Enums;
using System.Collections.Generic;

namespace LorviNor.Classes
{
    public class clsLogMessage
    {
        public string LanguageKey { get; set; }
        /// <summary>
        /// Stays null unless a constructor taking a dictionary is used.
        /// </summary>
        public Dictionary<string, string> DicParams { get; set; }
        public eLogStatus LogStatus { get; set; }
        public string TechnicalDetails { get; set; }
        public clsLogMessage(string prmLanguageKey)
        {
            LanguageKey = prmLanguageKey;
        }

        public clsLogMessage(string prmLanguageKey, eLogStatus prmStatus)
            : this(prmLanguageKey)
        {
            LogStatus = prmStatus;
        }

        /// <summary>
        /// Passes None explicitly, which equals the enum default, so LogStatus is 0 either way.
        /// </summary>
        public clsLogMessage(string prmLanguageKey, Dictionary<string, string> prmDicParams)
            : this(prmLanguageKey, eLogStatus.None)
        {
            DicParams = prmDicParams;
        }

        public clsLogMessage(string prmLanguageKey, Dictionary<string, string> prmDicParams, eLogStatus prmStatus)
            : this(prmLanguageKey)
        {
            DicParams = prmDicParams;
            LogStatus = prmStatus;
        }
    }
}
