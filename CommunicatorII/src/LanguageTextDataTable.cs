using CommunicatorIICommon;
using System;
using System.Data;
using System.IO;

namespace CommunicatorII
{
    public static class LanguageTextDataTable
    {
        private static DataTable m_DtLanguages;

        /// <summary>
        /// load all languages data into datatable
        /// </summary>
        /// <param name="path"></param>
        /// <param name="isFirstRowHeader"></param>
        public static void LoadDataTableFromCsv(string path, Boolean isFirstRowHeader)
        {
            try
            {
                ErrorHandler.DebugMessage("Load the translation file path is " + path);
                var allLines = File.ReadAllLines(path);

                ///load The header line 
                var headers = allLines[0].Split(',');

                ///Create DataTable
                var numberOfColumns = headers.GetLength(0);
                m_DtLanguages = new DataTable();

                ///set all headers  to DataTable
                for (var column = 0; column < numberOfColumns; column++)
                {
                    m_DtLanguages.Columns.Add(headers[column].ToLower(), typeof(string));
                }

                /// Set all row data to DataTable
                for (var row = 1; row < allLines.GetLength(0); row++)
                {
                    headers = allLines[row].Split(',');
                    var newRow = m_DtLanguages.NewRow();
                    for (var column = 0; column < numberOfColumns; column++)
                    {
                        newRow[column] = column < headers.Length ? headers[column] : string.Empty;
                    }
                    m_DtLanguages.Rows.Add(newRow);
                }
                ErrorHandler.DebugMessage("Translation file DT contain all rows");
            }
            catch (Exception ex)
            {
                ErrorHandler.ErrorMessage("Got exception when trying to read the translation file" + ex);
            }
        }

        /// <summary>
        /// Method get alarm number and return the translation of the alarm from DataTable 
        /// </summary>
        /// <param name="nAlarmNumber"></param>
        /// <returns></returns>
        public static DataRow GetRowByAlarmNumber(int nAlarmNumber)
        {
            try
            {
                ErrorHandler.DebugMessage("In function GetRowByAlarmNumber AlarmNumber is " + nAlarmNumber);
                DataRow resultDataRow = null;
                foreach (DataRow rowData in m_DtLanguages.Rows)
                {
                    ///the column with this language(A_L) is the key
                    ///(the second itam in the array is the name of this language)
                    if (rowData.ItemArray[1].ToString() == "Alarm_List_" + nAlarmNumber)
                    {
                        ErrorHandler.DebugMessage("In function GetRowByAlarmNumber found wanted row");
                        resultDataRow = rowData;
                        break;
                    }
                }
                return resultDataRow;
            }
            catch (Exception ex)
            {
                //log exception
                ErrorHandler.ErrorMessage("Got exception when GetRowByAlarmNumber Alarm number is " + nAlarmNumber + "Exception is " + ex);
                return null;
            }
        }

        public static DataRow GetEnglishByKeyInEnglish(string strKeyInEnglish)
        {
            try
            {
                ErrorHandler.DebugMessage("GetEnglishByKeyInEnglish the string is " + strKeyInEnglish);
                bool bHaveRow = false;
                string key = strKeyInEnglish;
                DataRow resultDataRow = null;
                foreach (DataRow rowData in m_DtLanguages.Rows)
                {
                    ///the column with this language(A_L) is the key
                    ///(the second itam in the array is the name of this language)
                    if (rowData.ItemArray[1].ToString() == key)
                    {
                        resultDataRow = rowData;
                        bHaveRow = true;
                        break;
                    }
                }
                if (bHaveRow)
                {
                    return resultDataRow;
                }
                ErrorHandler.ErrorMessage("In GetEnglishByKeyInEnglish return null");
                return null;
            }
            catch (Exception)
            {
                //log exception
                ErrorHandler.ErrorMessage("In GetEnglishByKeyInEnglish return null found no translation for " + strKeyInEnglish);
                return null;
            }
        }
    }

}
