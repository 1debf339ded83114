/*
 * Loads a tab-separated translation table from a text file into one tag-to-text dictionary per
 * language, then answers lookups for a given language or for the language chosen in the current
 * web session. The constructor builds everything once through createLanguageDictionary, and the
 * lookup methods only read _dicAllMultiLanguageContent afterwards. The header row names the
 * languages, and each later row holds a tag in its first column followed by one text per language.
 * When no language is passed, CurrLanguage picks the session value and falls back to
 * DefaultLanguage.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using LorviNor.Helpers.Validation;
using System.IO;
using System.Text.RegularExpressions;
using System.Web;

namespace LorviNor.Helpers.MultiLnaguages
{
    public class clsHelperMngIng_MultiLanguage
    {
        /// <summary>
        /// Separates the columns of every file row; tag lists passed to the lookups use the comma
        /// delimiter below instead.
        /// </summary>
        const string c_FileDelimter = "\t";
        const string c_TagsDelimter = ",";

        /// <summary>
        /// The outer key is a language name from the header row and the inner key is a tag from
        /// column 0; it stays null until the constructor has read the file.
        /// </summary>
        ConcurrentDictionary<string, ConcurrentDictionary<string, string>> _dicAllMultiLanguageContent = null;
        public ConcurrentDictionary<string, ConcurrentDictionary<string, string>> DicAllMultiLanguageContent
        {
            get
            {
                return _dicAllMultiLanguageContent;
            }

        }
        
        /// <summary>
        /// Maps each loaded language name to its header column index, which starts at 1 because
        /// column 0 holds the tags.
        /// </summary>
        public Dictionary<string, int> DicLanguageIndexs { get; set; }
        public string DefaultLanguage { get; private set; }
        /// <summary>
        /// An empty or whitespace session value counts as not set, so DefaultLanguage is returned;
        /// DefaultLanguage is not checked against the loaded languages.
        /// </summary>
        public string CurrLanguage
        {
            get
            {
                string lResult = "";

                if (string.IsNullOrWhiteSpace(CurrSessionLanguage))
                {
                    lResult = DefaultLanguage;
                }
                else
                {
                    lResult = CurrSessionLanguage;
                }

                return lResult;
            }
        }
        /// <summary>
        /// Yields an empty string rather than null when there is no current request, no session or
        /// no stored value.
        /// </summary>
        public string CurrSessionLanguage
        {
            get
            {
                string lResult = "";
                
                if ((HttpContext.Current != null) && (HttpContext.Current.Session != null) && (HttpContext.Current.Session["SessionLanguage"] != null))
                {
                    lResult = HttpContext.Current.Session["SessionLanguage"].ToString();
                }

                return lResult;
            }
            // Must only be set during a request that has session state, because
            // HttpContext.Current and its Session are used directly here.
            set
            {
                HttpContext.Current.Session["SessionLanguage"] = value;
            }
        }

        public clsHelperMngIng_MultiLanguage(string prmMultiLanguagePath, string prmDefaultLanguage)
        {            
            DefaultLanguage = prmDefaultLanguage;
            string lMultiLanguageFullPath = clsHelperMngStat_Path.ParsePathVaribles(prmMultiLanguagePath);
            // The existence check runs before loading, so a bad path fails here with the resolved
            // path in the message.
            if(!File.Exists(lMultiLanguageFullPath))
            {
                throw new FileNotFoundException(string.Format("The multi language file path : '{0}' does not exists.", lMultiLanguageFullPath));
            }

            createLanguageDictionary(lMultiLanguageFullPath);
        }

        public Dictionary<string, string> GetValuesByTags(string prmTags)
        {
            return GetValuesByTags(this.CurrLanguage, prmTags);
        }
        /// <summary>
        /// Returns only tags that exist for the language, and a tag listed twice appears once; an
        /// unknown language gives an empty dictionary. For example, "A,,B,X" with A and B defined
        /// returns A and B, skipping the blank entry and the missing X.
        /// </summary>
        public Dictionary<string, string> GetValuesByTags(string prmLangaue, string prmTags)
        {
            Dictionary<string, string> lResult = new Dictionary<string, string>();

            ConcurrentDictionary<string, string> lContentDic = null;
            if (_dicAllMultiLanguageContent.TryGetValue(prmLangaue, out lContentDic))
            {
                // Tags are not trimmed, so "A, B" looks up " B" with its leading space and finds
                // nothing for it.
                string[] arrTags = Regex.Split(prmTags, c_TagsDelimter);
                foreach (string tag in arrTags)
                {
                    if (!string.IsNullOrWhiteSpace(tag))
                    {
                        string lMsg = null;
                        if (lContentDic.TryGetValue(tag, out lMsg))
                        {
                            if (!lResult.ContainsKey(tag))
                            { 
                                lResult.Add(tag, lMsg);
                            }
                        }
                    }
                }
            }

            return lResult;
        }

        public Dictionary<string, string> GetAllLanguageValues()
        {
            return GetAllLanguageValues(this.CurrLanguage);
        }
        public Dictionary<string, string> GetAllLanguageValues(string prmLangaue)
        {
            Dictionary<string, string> lResult = new Dictionary<string, string>();

            ConcurrentDictionary<string, string> lContentDic = null;
            if (_dicAllMultiLanguageContent.TryGetValue(prmLangaue, out lContentDic))
            {
                // Copies into a new Dictionary so callers can change the result without touching
                // the loaded table.
                lResult = lContentDic.ToDictionary(item => item.Key, item => item.Value);
            }

            return lResult;
        }

        public string GetValue(string prmTags)
        {
            return GetValue(this.CurrLanguage, prmTags);
        }
        /// <summary>
        /// Tries the comma-separated tags in order and returns the text of the first one found,
        /// which allows a fallback list such as "SpecificTag,GeneralTag". It returns an empty
        /// string when none match or the language is unknown.
        /// </summary>
        public string GetValue(string prmLangauge, string prmTags)
        {
            string lResult = "";

            ConcurrentDictionary<string, string> lContentDic = null;
            if (_dicAllMultiLanguageContent.TryGetValue(prmLangauge, out lContentDic))
            {
                string[] arrTags = Regex.Split(prmTags, c_TagsDelimter);
                foreach (string tag in arrTags)
                {
                    if (!string.IsNullOrWhiteSpace(tag))
                    {
                        string lMsg = null;
                        if (lContentDic.TryGetValue(tag, out lMsg))
                        {
                            lResult = lMsg;
                            break;
                        }
                    }
                }
            }

            return lResult;
        }

        public void ParseValidationNotifications(string prmTags, List<clsValidationNotification> prmLstValidations)
        {
            foreach (clsValidationNotification validation in prmLstValidations)
            {
                string lMessage = GetValue(prmTags, validation.MessageLanguageKey);
                // A notification's Message is overwritten only when the lookup returns non-blank
                // text, so notifications without a translation keep their existing message.
                if (!string.IsNullOrWhiteSpace(lMessage))
                {
                    validation.Message = lMessage;
                }
            }
        }

        private void createLanguageDictionary(string multiLanguageFullPath)
        {
            DicLanguageIndexs = new Dictionary<string, int>();
            _dicAllMultiLanguageContent = new ConcurrentDictionary<string, ConcurrentDictionary<string, string>>();

            // Reads the whole file as UTF-8 and then walks it line by line; the first line must be
            // the header, and if it is blank no language is loaded at all.
            string lFullText = File.ReadAllText(multiLanguageFullPath, Encoding.UTF8);

            using (StringReader reader = new StringReader(lFullText))
            {
                string[] arrValues;

                string line = reader.ReadLine();
                if (!string.IsNullOrWhiteSpace(line))
                {
                    //"First Row" (example: MsgTag, English, Hebrew, Spanish)
                    arrValues = line.Split(new string[] { c_FileDelimter }, StringSplitOptions.None);
                    if (arrValues.Length > 1)
                    {
                        string lLanguageArr;
                        for (int i = 1; i < arrValues.Length; i++)
                        {
                            lLanguageArr = arrValues[i];
                            // Blank and repeated language names are skipped, so the first column
                            // with a given name owns it. Later columns with the same name still
                            // reach that dictionary in the row loop, but TryAdd keeps the first
                            // column's value.
                            if ((!string.IsNullOrWhiteSpace(lLanguageArr)) && (!_dicAllMultiLanguageContent.ContainsKey(lLanguageArr)))
                            {
                                _dicAllMultiLanguageContent.TryAdd(lLanguageArr, new ConcurrentDictionary<string, string>());
                                DicLanguageIndexs.Add(lLanguageArr, i);
                            }
                        }
                    }

                    //Rows from 2 and plus (example: MsgTag, MyMessage, MsgTag2, ...
                    string[] arrRowValues;
                    ConcurrentDictionary<string, string> lDicLanguageContent = null;
                    // Continues until ReadLine returns null and skips blank lines, so blank lines
                    // inside the table do not end loading.
                    do
                    {
                        line = reader.ReadLine();
                        if (!string.IsNullOrWhiteSpace(line))
                        {
                            arrRowValues = line.Split(new string[] { c_FileDelimter }, StringSplitOptions.None);
                            // Rows holding only a tag and no text are ignored.
                            if (arrRowValues.Length > 1)
                            {
                                for (int j = 1; j < arrRowValues.Length; j++)
                                {
                                    // Cells beyond the header width are dropped, and a short row
                                    // leaves the missing languages without that tag.
                                    if (j < arrValues.Length)
                                    {
                                        var lLanguageArr = arrValues[j];
                                        if (!string.IsNullOrWhiteSpace(lLanguageArr) && _dicAllMultiLanguageContent.ContainsKey(lLanguageArr))
                                        {
                                            if (_dicAllMultiLanguageContent.TryGetValue(lLanguageArr, out lDicLanguageContent))
                                            {
                                                // An empty cell in any language after the first
                                                // falls back to the first language's text. For
                                                // example, with header "Tag\tEnglish\tHebrew" the
                                                // row "Hi\tHello\t" stores "Hello" for both
                                                // languages. An empty cell in the first language
                                                // column is stored as is.
                                                if ((j > 1) && string.IsNullOrWhiteSpace(arrRowValues[j]))
                                                {
                                                    lDicLanguageContent.TryAdd(arrRowValues[0], arrRowValues[1]);
                                                }
                                                else
                                                {
                                                    // TryAdd keeps the first row for a tag, so a
                                                    // repeated tag further down the file is ignored.
                                                    lDicLanguageContent.TryAdd(arrRowValues[0], arrRowValues[j]);
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    } while (line != null);
                }
            }
        }
    }
}
