/*
 * Describes one language entry and keeps shared static tables: the supported language names, the
 * ones written right to left, and each name's native display text.
 */
using System.Collections.Generic;
using System.Runtime.CompilerServices;

namespace RNBLNext.Interface.Models
{
    public class clsLanguage
    {
        public int LanguageIndex { get; set; }
        public string LanguageName { get; set; }
        public string DisplayText { get; set; }
        public bool IsRightToLeft { get; set; }

        /// <summary>
        /// These tables use the default case-sensitive string comparison, so lookups need
        /// upper-case names such as "HEBREW"; they are public and mutable and shared by all code.
        /// </summary>
        public static HashSet<string> RightToLeftLanguages = new HashSet<string>() { "HEBREW" };
        public static HashSet<string> SupportedLanguages = new HashSet<string>() { "ENGLISH", "ROMANIAN", "SPANISH", "POLISH", "CHINESE", "HEBREW", "RUSSIAN", "PORTUGUESE", "JAPANESE", "KOREAN" };
        public static Dictionary<string, string> DicLanguagesDispalyTexts = new Dictionary<string, string>() { { "ENGLISH", "English" }, { "ROMANIAN", "Română" }, { "SPANISH", "Español" }, { "POLISH", "polski" }, { "CHINESE", "汉语" }, { "HEBREW", "עברית" }, { "RUSSIAN", "Русский" }, { "PORTUGUESE", "Português" }, { "JAPANESE", "日本語" }, { "KOREAN", "조선말" } };
    }

}
