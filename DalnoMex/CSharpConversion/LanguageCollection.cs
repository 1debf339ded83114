/*
 * Looks up localized strings in the base class's Col collection of ControllerLanguage entries,
 * either by position or by key. Each entry holds KeyLanguagesStr, indexed by a language's byte
 * value. The position indexer and the key-only indexer read the entry's own SelectedLanguage and
 * fall back to slot 1 when that text is null or empty. The key-plus-language indexer reads only
 * the requested slot. The key indexers return an empty string for a missing key or any exception.
 */
using System;
using System.Linq;
using System.Windows.Forms;

namespace DalnoMex
{
    public class LanguageCollection : MyCol
    {
        public LanguageCollection(Lang SelectedLangauge) : base(SelectedLangauge)
        {
        }

        public override object this[int index]
        {
            get
            {
                ControllerLanguage res = default;
                if (index == 0) { return ""; }  //This system assumes we start with 1 as the first element.
                // ElementAt walks Col in enumeration order; an index past the end throws here,
                // since this indexer has no try/catch.
                res = (ControllerLanguage)Col.ElementAt(index).Value;

                //If no text exists for the requested language, fall back to the language in the first element.
                if (string.IsNullOrEmpty(res.KeyLanguagesStr[(byte)res.SelectedLanguage]))
                {
                    return res.KeyLanguagesStr[1];
                }
                return res.KeyLanguagesStr[(byte)res.SelectedLanguage];
            }
        }
        public override object this[string key]
        {
            get
            {
                try
                {
                    ControllerLanguage res = default;
                    if (Col.ContainsKey(key))
                        res = (ControllerLanguage)Col[key];
                    else return "";
                    res = (ControllerLanguage)Col[key];
                    if (string.IsNullOrEmpty(res.KeyLanguagesStr[(byte)res.SelectedLanguage]))
                    {
                        return res.KeyLanguagesStr[1];
                    }
                    else
                        return res.KeyLanguagesStr[(byte)res.SelectedLanguage];
                }
                catch (Exception)
                { return ""; }
            }
        }
        public override object this[string key, Lang RequestedLangauge]
        {
            get
            {
                try
                {
                    ControllerLanguage res = default;
                    if (Col.ContainsKey(key))
                        res = (ControllerLanguage)Col[key];
                    else return "";
                    // No fallback here, so an empty slot is returned as is, and an out-of-range
                    // language byte is caught and yields "".
                    return res.KeyLanguagesStr[(byte)RequestedLangauge];
                }
                catch (Exception)
                { return ""; }

            }
        }
    }
}
