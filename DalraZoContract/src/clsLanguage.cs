/*
 * Describes one UI language and holds static lookup tables shared by every instance. These are the
 * upper-case names the app supports, their native display texts, and a set of right-to-left names
 * that starts empty.
 */
using System.Collections.Generic;

namespace DalraZo.Contract
{
    public class clsLanguage
    {
        public static HashSet<string> RightToLeftLanguages = new HashSet<string>();

        /// <summary>
        /// The set uses the default case-sensitive comparer, so lookups must pass upper-case names
        /// such as "HEBREW".
        /// </summary>
        public static HashSet<string> SupportedLanguages = new HashSet<string>() { "ENGLISH", "ROMANIAN", "SPANISH", "POLISH", "CHINESE",
                                                                                      "HEBREW", "ARABIC", "RUSSIAN", "PORTUGUESE", "JAPANESE", "KOREAN"
                                                                                    };
        /// <summary>
        /// Holds the same eleven keys as SupportedLanguages, each mapped to the name as written in
        /// that language. Lookups are case-sensitive in the same way.
        /// </summary>
        public static Dictionary<string, string> DicLanguagesDispalyTexts = new Dictionary<string, string>() { { "ENGLISH", "English" }, { "ROMANIAN", "Română" }, { "SPANISH", "Español" },
            { "POLISH", "polski" }, { "CHINESE", "汉语" }, { "HEBREW", "עברית" }, { "ARABIC", "عَرَب" }, { "RUSSIAN", "Русский" }, {"PORTUGUESE", "Português" }, { "JAPANESE", "日本語" },
            { "KOREAN", "조선말" }
        };

        public int LanguageIndex { get; set; }

        public string LanguageName { get; set; }

        public string DisplayText { set; get; }

        public bool IsRightToLeft { get; set; }
    }
}
