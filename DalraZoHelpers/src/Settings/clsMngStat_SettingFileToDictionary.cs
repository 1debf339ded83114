/*
 * Reads a settings file into a dictionary, taking one key/value pair per line with the two parts
 * separated by "==". The path goes through ParsePathVaribles first, and if no file exists there
 * the result is an empty dictionary rather than an error.
 */
using System;
using System.Collections.Generic;
using System.IO;

namespace DalraZo.Helpers.Settings
{
    /// <summary>
    /// Mng on the setting file for parms and parms separator character
    /// (*) Donot support comments
    /// </summary>
    public static class clsMngStat_SettingFileToDictionary
    {
        private static string _settingsDelimiter = "==";

        public static Dictionary<string, string> CreateDictionaryFromSettingFile(string prmFilePath)
        {
            //define default value
            Dictionary<string, string> dicReturned = new Dictionary<string, string>();
            string[] strLines;
            string[] strParams;
            string strContent;
            string[] lineSeparator = new string[] { "\r\n", "\n" };
            string[] paramSeparator = new string[] { _settingsDelimiter };

            //validation
            FileInfo fiSettingFile = new FileInfo(clsHelperMngStat_Path.ParsePathVaribles(prmFilePath));

            //read lines 
            if (fiSettingFile.Exists)
            {
                strContent = File.ReadAllText(fiSettingFile.FullName);
                // Splitting on both "\r\n" and "\n" accepts Windows and Unix line endings, and
                // "\r\n" is listed first so it is taken as one separator.
                strLines = strContent.Split(lineSeparator, StringSplitOptions.None);

                //store data in primitve Dictionary
                Dictionary<string, string> dicSettingKeysToVals = new Dictionary<string, string>();

                //create the primitives Dictionary
                foreach (string strLine in strLines)
                {
                    // Only the whole line is trimmed, so "key == val" gives key "key " and value "
                    // val". A line with no delimiter, or with two or more, does not split into
                    // exactly two parts and is skipped, which is how blank lines are ignored.
                    strParams = strLine.Trim().Split(paramSeparator, StringSplitOptions.None);
                    if (strParams.Length == 2)
                    {
                        // Add throws ArgumentException on a repeated key, so a duplicate setting
                        // aborts the whole read.
                        dicReturned.Add(strParams[0], strParams[1]);
                    }
                }
            }

            return dicReturned;
        }
    }
}
