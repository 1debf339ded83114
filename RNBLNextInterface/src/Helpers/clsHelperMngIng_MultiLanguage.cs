/*
 * Loads a comma-delimited translation table from a UTF-8 file into nested dictionaries, keyed
 * first by language and then by tag, and answers text lookups against it. The constructor reads
 * the whole file once. The header row names the languages from its second cell onward, and each
 * later row holds a tag in its first cell followed by one text per language column. After loading,
 * the lookup methods only read the built dictionaries, and each parameterless overload queries the
 * language that CurrLanguage returns.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace RNBLNext.Interface.Helpers
{
    public class clsHelperMngIng_MultiLanguage
    {

        #region Private consts

        /// <summary>
        /// Data rows are matched against this delimiter ordinally and may span several characters,
        /// because SplitCsvLine skips past its full length.
        /// </summary>
        private const string c_FileDelimter = ",";
        private const string c_TagsDelimter = ",";//Multiple languages

        #endregion

        #region Private Properties

        /// <summary>
        /// The outer key is the header cell text and the inner key is the tag from column 0. The
        /// getter exposes this live instance, so callers share its state.
        /// </summary>
        private ConcurrentDictionary<string, ConcurrentDictionary<string, string>> _dicAllMultiLanguageContent;

        #endregion

        #region Public Properties

        public ConcurrentDictionary<string, ConcurrentDictionary<string, string>> DicAllMultiLanguageContent
        {
            get { return _dicAllMultiLanguageContent; }
        }

        /// <summary>
        /// Maps each distinct language name to its first column index in the header, for example
        /// "TAG,ENGLISH,HEBREW" gives ENGLISH=1 and HEBREW=2.
        /// </summary>
        public Dictionary<string, int> DicLanguageIndexs { get; set; }

        public string DefaultLanguage { get; }

        /// <summary>
        /// Both parameterless overloads rely on this fixed value, so they only find content when
        /// the header has a column named exactly ENGLISH.
        /// </summary>
        public string CurrLanguage
        {
            get { return "ENGLISH"; }
        }

        #endregion

        #region C'tor

        public clsHelperMngIng_MultiLanguage(string prmMultiLanguagePath, string prmDefaultLanguage)
        {
            DefaultLanguage = prmDefaultLanguage;

            CreateLanguageDictionary(prmMultiLanguagePath);
        }
        #endregion

        #region Public Methods

        //Tags = comma delimiter tags
        public Dictionary<string, string> GetValuesByTags(string prmTags)
        {
            return GetValuesByTags(CurrLanguage, prmTags);
        }
        /// <summary>
        /// Returns only the tags that were found, in request order. Tags are not trimmed, so in "A,
        /// B" the second tag is " B". An unknown language gives an empty dictionary.
        /// </summary>
        public Dictionary<string, string> GetValuesByTags(string prmLangaue, string prmTags)
        {
            Dictionary<string, string> dicResullt = new Dictionary<string, string>();

            ConcurrentDictionary<string, string> tempVar;

            if (_dicAllMultiLanguageContent.TryGetValue(prmLangaue, out tempVar))
            {
                // Split the string into delimeted tags
                string[] arrTags = Regex.Split(prmTags, c_TagsDelimter);

                foreach (var tag in arrTags)
                {
                    if (!string.IsNullOrWhiteSpace(tag))
                    {
                        if (tempVar.TryGetValue(tag, out string tagValue))
                        {
                            // A repeated tag such as "A,A" keeps a single entry instead of
                            // throwing.
                            if (!dicResullt.ContainsKey(tag))
                            {

                                dicResullt.Add(tag, tagValue);

                            }
                        }
                    }
                }
            }
            return dicResullt;
        }

        public Dictionary<string, string> GetAllLanguageValues()
        {
            return GetAllLanguageValues(CurrLanguage);
        }

        public Dictionary<string, string> GetAllLanguageValues(string prmLangaue)
        {
            Dictionary<string, string> dicResullt = new Dictionary<string, string>();

            if (_dicAllMultiLanguageContent.TryGetValue(prmLangaue, out ConcurrentDictionary<string, string> tempVar))
            {
                // ToDictionary builds a new dictionary, so changes to the result do not reach the
                // loaded content.
                dicResullt = tempVar.ToDictionary(f => f.Key, f => f.Value);
            }
            return dicResullt;
        }

        public string GetValue(string prmTags)
        {
            return GetValue(CurrLanguage, prmTags);
        }

        /// <summary>
        /// Returns the value of the first tag in the list that exists, for example "MISSING,TITLE"
        /// gives TITLE's text. It returns "" when no tag matches or the language is unknown.
        /// </summary>
        public string GetValue(string prmLangauge, string prmTags)
        {
            string result = "";

            if (_dicAllMultiLanguageContent.TryGetValue(prmLangauge, out ConcurrentDictionary<string, string> tempVar))
            {
                // Split the string into delimeted tags
                string[] arrTags = Regex.Split(prmTags, c_TagsDelimter);

                foreach (var tag in arrTags)
                {
                    if (!String.IsNullOrWhiteSpace(tag))
                    {
                        string tempResult;

                        if (tempVar.TryGetValue(tag, out tempResult))
                        {
                            result = tempResult;
                            break;
                        }
                    }

                }
            }

            return result;
        }
        #endregion

        #region Private Methods

        /// <summary>
        /// Splits one data row and honours quotes. A quote opens a quoted cell only at the start of
        /// the cell, a doubled quote inside it yields one quote, and delimiters inside quotes stay
        /// in the text. Example: a,"b,c","""" gives a, b,c and a single quote.
        /// </summary>
        private static string[] SplitCsvLine(string prmLine)
        {
            List<string> values = new List<string>();
            StringBuilder sb = new StringBuilder();
            bool inQuotes = false;
            for (int i = 0; i < prmLine.Length; i++)
            {
                char c = prmLine[i];
                if (inQuotes && c == '"')
                {
                    if (i + 1 < prmLine.Length && prmLine[i + 1] == '"') { sb.Append('"'); i++; }
                    else inQuotes = false;
                }
                else if (!inQuotes && c == '"' && sb.Length == 0)
                {
                    // A quote that appears after other characters in the cell is appended
                    // literally by the else branch.
                    inQuotes = true;
                }
                else if (!inQuotes && string.CompareOrdinal(prmLine, i, c_FileDelimter, 0, c_FileDelimter.Length) == 0)
                {
                    values.Add(sb.ToString());
                    sb.Clear();
                    // Advances past the rest of a multi-character delimiter. The loop's own
                    // increment covers the first character.
                    i += c_FileDelimter.Length - 1;
                }
                else
                {
                    sb.Append(c);
                }
            }
            // The last cell is always added, so "a," yields two cells: "a" and an empty one.
            values.Add(sb.ToString());
            return values.ToArray();
        }

        private void CreateLanguageDictionary(string multiLanguageFullPath)
        {
            DicLanguageIndexs = new Dictionary<string, int>();
            _dicAllMultiLanguageContent = new ConcurrentDictionary<string, ConcurrentDictionary<string, string>>();
            // The whole file is read before parsing. A missing or unreadable path throws out of
            // the constructor.
            string fileContent = File.ReadAllText(multiLanguageFullPath, Encoding.UTF8);

            using (StringReader reader = new StringReader(fileContent))
            {
                //Read first line only
                string line = reader.ReadLine();

                string[] fileColumns;

                // When the first line is blank, both dictionaries stay empty and every lookup
                // returns empty results.
                if (!string.IsNullOrWhiteSpace(line))
                {
                    // The header is split on the raw delimiter without quote handling, so column
                    // names are taken literally.
                    fileColumns = line.Split(new string[] { c_FileDelimter }, StringSplitOptions.None);

                    string cellString;

                    #region Read Colums

                    if (fileColumns.Length > 1) //starting from 1, we cant have a 0 language
                    {
                        for (int i = 1; i < fileColumns.Length; i++)
                        {
                            cellString = fileColumns[i];
                            if (!string.IsNullOrWhiteSpace(cellString))
                            {
                                // When two columns share a language name, only the first one is
                                // registered. The later column's values then lose to the earlier
                                // ones, because TryAdd keeps the existing tag.
                                if (!_dicAllMultiLanguageContent.ContainsKey(cellString))
                                {
                                    //Add
                                    _dicAllMultiLanguageContent.TryAdd(cellString, new ConcurrentDictionary<string, string>());
                                    DicLanguageIndexs.Add(cellString, i);
                                }
                            }
                        }
                    }
                    #endregion

                    #region Read Rows
                    string[] rowValues;
                    while ((line = reader.ReadLine()) != null)
                    {
                        if (!string.IsNullOrWhiteSpace(line))
                        {
                            rowValues = SplitCsvLine(line);

                            // A row with only a tag cell adds nothing. Cells beyond the header's
                            // width are ignored by the check below.
                            if (rowValues.Length > 1)
                            {
                                for (int i = 1; i < rowValues.Length; i++)
                                {
                                    if (i < fileColumns.Length)
                                    {
                                        cellString = fileColumns[i];
                                        if (!string.IsNullOrWhiteSpace(cellString))
                                        {
                                            if (_dicAllMultiLanguageContent.ContainsKey(cellString))
                                            {
                                                if (_dicAllMultiLanguageContent.TryGetValue(cellString, out ConcurrentDictionary<string, string> dicLanguagesTags))
                                                {
                                                    // A blank translation falls back to the first
                                                    // language column. With header "TAG,EN,FR", the row
                                                    // "HI,Hello," stores "Hello" under FR.
                                                    if ((i > 1) && String.IsNullOrWhiteSpace(rowValues[i]))
                                                    {
                                                        // TryAdd keeps the first row for a repeated tag, so
                                                        // later duplicates are ignored.
                                                        dicLanguagesTags.TryAdd(rowValues[0], rowValues[1]);
                                                    }
                                                    else
                                                    {
                                                        //Add tags
                                                        dicLanguagesTags.TryAdd(rowValues[0], rowValues[i]);
                                                    }
                                                }
                                            }
                                        }

                                    }

                                }
                            }
                        }

                    }
                }
                #endregion

            }
        }

        #endregion
    }
}
