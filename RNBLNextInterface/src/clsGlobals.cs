/*
 * Builds one multi-language manager from Data/MultiLanguage.csv under the application's base
 * directory, defaulting to ENGLISH, and gives clsFarmUser the same instance. Until Init runs,
 * MultiLanguageManagerObj stays null.
 */
using RNBLNext.Interface.Helpers;
using RNBLNext.Interface.Models;

namespace RNBLNext.Interface
{
    public static class clsGlobals
    {
        public static clsHelperMngIng_MultiLanguage MultiLanguageManagerObj { get; set; }
        public static void Init()
        {
            string multiLanguageFilePath = System.IO.Path.Combine(System.AppContext.BaseDirectory, "Data", "MultiLanguage.csv");
            MultiLanguageManagerObj = new clsHelperMngIng_MultiLanguage(multiLanguageFilePath, "ENGLISH");
            clsFarmUser.MultiLanguageManagerObj = MultiLanguageManagerObj;
        }
    }
}
