/*
 * Translates the header keys inside outgoing message text into an operator's language. Operator
 * language IDs map to columns of the language text table and are cached after the first load.
 * GetColPositionByOperatorLanguage supplies the column that TranslateMessageByLanguageText reads.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using CommunicatorIICommon;

namespace CommunicatorII
{
   public static class ClassHeaderTranslations
    {
       /// <summary>
       /// Cache from language ID to column position, filled from the languages table on the first
       /// miss.
       /// </summary>
       private static Dictionary<int, int> m_LanguageColPosition = new Dictionary<int,int>();

       /// <summary>
       /// Replaces each listed key found in the text with the row's value in column nColPosition.
       /// It falls back to column 2, the English text, when that value is empty, "NULL" or "\"\"".
       /// A key with no row is logged, and the method always returns true.
       /// </summary>
       public static bool TranslateMessageByLanguageText(ref string strMsgToTranslate, int nColPosition)
       {

           string[] MessageKeyToTranslate = {
                                   "Header_Alarms","Header_Farm", "Header_Controller", "Header_Communicator",
                                   "Header_Sender","Header_Date","Header_Test_Msg","Header_Operator_Name",
                                   "Header_ValidAlarms"
                                  };

           foreach (string strMessageKeyToTranslate in MessageKeyToTranslate)
           {
               if (!strMsgToTranslate.Contains(strMessageKeyToTranslate))
                   continue;


               var row = LanguageTextDataTable.GetEnglishByKeyInEnglish(strMessageKeyToTranslate);

               if (row != null)
               {

                   string sColumnValue = ((string)row.ItemArray[nColPosition]);
                   if (sColumnValue == String.Empty || sColumnValue == null || sColumnValue == "NULL" || sColumnValue == "\"\"") //Default value when development didn’t add language equivalent	
                   {
                       // Replace changes every occurrence of the key, so a header that appears
                       // twice is translated in both places.
                       strMsgToTranslate = strMsgToTranslate.Replace(strMessageKeyToTranslate, ((string)row.ItemArray[2]));//English
                   }
                   else
                   {
                       strMsgToTranslate = strMsgToTranslate.Replace(strMessageKeyToTranslate, ((string)row.ItemArray[nColPosition]));
                   }

               }
               else
               {
                   ErrorHandler.ErrorMessage("Found no translation to " + strMessageKeyToTranslate);
               }
           }

           return true;

       }

       /// <summary>
       /// Returns the cached column for the language plus one. A language not found, or any
       /// exception, gives the default 1 plus one, that is 2, the English column used as the
       /// fallback above. Example: a language with ColPosInLanguageText 3 gives 4.
       /// </summary>
       public static int GetColPositionByOperatorLanguage(int nOperatorLanguage)
       {
           int ColIndex = 1;
           try
           {
               //Check if language exist in the memeory
               if (m_LanguageColPosition.ContainsKey(nOperatorLanguage))
               {
                   ColIndex = m_LanguageColPosition[nOperatorLanguage];
               }
               else
               {
                   // A miss loads every language from the table into the cache.
                   var dbLanguages = ObjectFactory.CreateType<DBLanguages>();
                   foreach (Language l in dbLanguages)
                   {
                       m_LanguageColPosition.Add(l.ID, l.ColPosInLanguageText);
                   }

                   if (m_LanguageColPosition.ContainsKey(nOperatorLanguage))
                   {
                       ColIndex = m_LanguageColPosition[nOperatorLanguage];
                   }

               }
             
           }
           catch (Exception)
           {
               return ColIndex + 1;
           }

           return ColIndex + 1;
       }

    }
}
