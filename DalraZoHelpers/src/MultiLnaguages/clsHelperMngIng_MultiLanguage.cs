// The multi-language texts under the name the DalraZo callers use: the LorviNor.Helpers class of the same name reads them.
using System.Collections.Concurrent;

namespace DalraZo.Helpers.MultiLnaguages
{
    public class clsHelperMngIng_MultiLanguage : LorviNor.Helpers.MultiLnaguages.clsHelperMngIng_MultiLanguage
    {
        public clsHelperMngIng_MultiLanguage(string prmMultiLanguagePath, string prmDefaultLanguage)
            : base(prmMultiLanguagePath, prmDefaultLanguage)
        {
        }

        public string GetLanguageValueByKey(string prmLanguage, string prmKey)
        {
            ConcurrentDictionary<string, string> lContentDic = null;
            string lResult;
            if (prmKey != null && DicAllMultiLanguageContent.TryGetValue(prmLanguage, out lContentDic) && lContentDic.TryGetValue(prmKey, out lResult))
                return lResult;
            return prmKey;
        }
    }
}
