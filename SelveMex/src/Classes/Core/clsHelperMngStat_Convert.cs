/*
 * Static helpers that turn loosely typed values, typically read from data rows, into CLR values
 * with fallback defaults, or turn them back into DBNull for writing. Most of the null checks go
 * through IsDBNull. RegisterTypeConverter changes TypeDescriptor for the whole process, so a
 * converter registered for a type is what later ChangeType calls for that type use. The
 * dictionary-to-DataTable methods write ParmKey and ParmValue columns, and
 * ConvertDataTableToDictionary reads those same columns back.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Collections.Generic;
using System.Data;
using System.Xml.Serialization;
namespace SelveMex.Classes.Core


{
    public class clsHelperMngStat_Convert
    {
        public static T ChangeType<T>(object value)
        {
            // Casts the boxed result of the non-generic overload, so ChangeType<int>("42") returns
            // 42.
            return (T)ChangeType(typeof(T), value);
        }

        public static object ChangeType(Type t, object value)
        {
            // The converter comes from TypeDescriptor, so one added through RegisterTypeConverter
            // takes precedence here; ConvertFrom throws NotSupportedException when the converter
            // cannot handle the source type.
            TypeConverter tc = TypeDescriptor.GetConverter(t);
            return tc.ConvertFrom(value);
            
        }

        public static void RegisterTypeConverter<T, TC>() where TC : TypeConverter

        {
            // Attaches the attribute at runtime for the type itself, so every later
            // TypeDescriptor.GetConverter(typeof(T)) in the process returns a TC instance.
            TypeDescriptor.AddAttributes(typeof(T),

            new TypeConverterAttribute(typeof(TC)));
        }


        public static long ChkNullInt64(object i_PrmNum)
        {
            long l_RetVal = 0;
            // Null and DBNull both fall back to 0; a non-numeric string makes Convert.ToInt64
            // throw.
            if ((!IsDBNull(i_PrmNum)) && (i_PrmNum != null))
            {
                l_RetVal = Convert.ToInt64(i_PrmNum);

            }

            return l_RetVal;
        }

        public static double ChkNullNum(object i_PrmNum)
        {
            double l_RetVal = 0;
            // DBNull.ToString() is empty, so DBNull and blank strings both end up here and yield 0
            // before any conversion is tried.
            if (i_PrmNum == null || String.IsNullOrWhiteSpace(i_PrmNum.ToString()))
                l_RetVal = 0;
            else if ((!IsDBNull(i_PrmNum)) && (i_PrmNum != null))
            {
                l_RetVal = Convert.ToDouble(i_PrmNum);

            }

            return l_RetVal;
        }

        public static object ChkDBNullNum(object i_PrmNum)
        {
            
            // Null and DBNull map to DBNull.Value so the result can go straight into a database
            // parameter or column.
            if (IsDBNull(i_PrmNum) || i_PrmNum == null)
                return DBNull.Value;
            else
            {
                // Infinity and NaN cannot be stored as numeric column values, so they also become
                // DBNull; any other value is returned as the original object, not as the converted
                // double.
                if (Double.IsInfinity(Convert.ToDouble(i_PrmNum)) || double.IsNaN(Convert.ToDouble(i_PrmNum)))
                    return DBNull.Value;

            }
            return i_PrmNum;
        }

        public static object ChkDBNullInt(object i_PrmNum)
        {
            if (IsDBNull(i_PrmNum) || i_PrmNum == null || Double.IsInfinity(Convert.ToDouble(i_PrmNum)) || Double.IsNaN(Convert.ToDouble(i_PrmNum)))
                return DBNull.Value;
            else
                return i_PrmNum;

        }

        public static int ChkNullInt(object i_PrmNum)
        {
            int l_RetVal = 0;
            // Only a blank string is caught here; other strings go to Convert.ToInt32, which
            // parses "42" but throws on "3.7".
            if (i_PrmNum != null && i_PrmNum.GetType() == typeof(string) && String.IsNullOrWhiteSpace(i_PrmNum.ToString()))
            {
                l_RetVal = 0;
                return l_RetVal;
            }

            if ((!IsDBNull(i_PrmNum)) && (i_PrmNum != null))
            {

                // Doubles are rounded to even, so 2.5 gives 2 and 3.5 gives 4.
                l_RetVal = Convert.ToInt32(i_PrmNum);

            }

            return l_RetVal;
        }

        public static bool ChkNullBool(object i_PrmBool)
        {
            bool l_RetVal = false;
            if ((!IsDBNull(i_PrmBool)) && (i_PrmBool != null))
                bool.TryParse(i_PrmBool.ToString(), out l_RetVal);
            return l_RetVal;
        }

        public static string ChkNullStr(object i_PrmStr)
        {
            string l_RetVal = "";
            if ((!IsDBNull(i_PrmStr)) && (i_PrmStr != null))
                l_RetVal = Convert.ToString(i_PrmStr);
            return l_RetVal;
        }

        public static DateTime ChkNullDate(object i_PrmDate)
        {
            DateTime l_RetVal;
            // Non-empty values are unboxed directly, so a date held as a string throws
            // InvalidCastException instead of being parsed.
            if (IsDBNull(i_PrmDate) || i_PrmDate == null)
                l_RetVal = DateTime.MinValue;
            else
                l_RetVal = (DateTime)i_PrmDate;
            return l_RetVal;
        }

        public static string DateValueToStr(object i_PrmDate)
        {
            string l_RetVal;
            if (IsDBNull(i_PrmDate) || i_PrmDate == null)
                l_RetVal = "";
            else
                l_RetVal = Convert.ToDateTime(i_PrmDate).ToOADate().ToString();
            return l_RetVal;
        }

        public static object ChkDBNullDate(object i_PrmDate)
        {

            object l_RetDate;

            // Null and DBNull become DBNull.Value and every other value passes through unchanged.
            if (IsDBNull(i_PrmDate) || i_PrmDate == null)
                l_RetDate = DBNull.Value;
            else if (i_PrmDate == DBNull.Value)
                l_RetDate = DBNull.Value;
            else
                l_RetDate = i_PrmDate;

            return l_RetDate;
        }

        public static bool IsDBNull(object i_PrmObj)
        {
            if (i_PrmObj is DBNull)
                return true;
            else
                return false;
        }

        /// <summary>
        /// Converts an datatable into generic dictionary
        /// </summary>
        /// <typeparam name="TKey">key danatype</typeparam>
        /// <typeparam name="TValue">value datatype</typeparam>
        /// <param name="prmdtData">DataTable to convert</param>
        /// <returns>Dictionary</returns>
        public static Dictionary<TKey, TValue> ConvertDataTableToDictionary<TKey, TValue>(DataTable prmdtData)
        {

            Dictionary<TKey, TValue> l_RetDictionary = new Dictionary<TKey, TValue>();
            foreach (DataRow dr in prmdtData.Rows)
            {

                // The table must have ParmKey and ParmValue columns; a repeated key makes Add
                // throw, and a DBNull value fails the cast unless TValue is object.
                l_RetDictionary.Add((TKey)dr["ParmKey"], (TValue)dr["ParmValue"]);
            }
            
            return l_RetDictionary;
        }



        /// <summary>
        /// Generic conversion DataTable  <==> Dictionary<typeparamref name="TKey"/>, <typeparamref name="TValue"/>>
        /// </summary>

        public static  DataTable ConvertStringObjectDictionaryToDataTableJustSerializable(Dictionary<string, object> prmDicParms, Boolean JustSerializable)
        {
            // Always filters, keeping only values that pass the serializable test in
            // ConvertDictionaryToDataTable.
            return ConvertDictionaryToDataTable<string, object>(prmDicParms, true);
        }


        public static DataTable ConvertDictionaryToDataTable<TKey, TValue>(Dictionary<TKey, TValue> prmDicParms)
        {
            return ConvertDictionaryToDataTable(prmDicParms, false);
        }

        /// <summary>
        /// Convert a dictionary into DataTable
        /// </summary>
        /// <typeparam name="TKey">Key Type</typeparam>
        /// <typeparam name="TValue">Value Type</typeparam>
        /// <param name="prmDicParms">Dictionary source</param>
        /// <param name="JustSerializable">if value is true, only serializable object is added to DataTable</param>
        /// <returns>DataTable</returns>
        public static DataTable ConvertDictionaryToDataTable<TKey, TValue>(Dictionary<TKey, TValue> prmDicParms,Boolean JustSerializable)
        {
            
            // Column types come from the generic arguments, so a Dictionary<string, object> gives
            // an object-typed ParmValue column.
            DataTable l_RetDataTable = new DataTable("tb_RequestResponseParms");
            l_RetDataTable.Columns.Add("ParmKey", typeof(TKey));
            l_RetDataTable.Columns.Add("ParmValue", typeof(TValue));

            foreach (var l_DicItemKey in prmDicParms.Keys)
            {
                TValue l_ParmValue = prmDicParms[l_DicItemKey];
                //if value is null  or only serializable items are desireded
                 if (l_ParmValue == null || !JustSerializable || l_ParmValue.GetType().IsPrimitive || l_ParmValue.GetType()== typeof(String) || l_ParmValue is IXmlSerializable)
                {
                    //Create new row
                    DataRow l_RowDataTable = l_RetDataTable.NewRow();
                    l_RowDataTable["ParmKey"] = l_DicItemKey;
                    l_RowDataTable["ParmValue"] = prmDicParms[l_DicItemKey];
                    l_RetDataTable.Rows.Add(l_RowDataTable);
                }
                                

                
            }

            return l_RetDataTable;
        }


        #region Convert String into MemoryStream

        /// <summary>
        /// Convert a string into a memory Stream
        /// </summary>
        /// <param name="prmString"></param>
        /// <returns></returns>
        public static MemoryStream ConvertStringToMemoryStream(string prmString)
        {
            var l_RetMemorySteam = new MemoryStream();
            // The writer is left undisposed because disposing it would also close the returned
            // stream; it uses the StreamWriter default UTF-8 encoding.
            var writer = new StreamWriter(l_RetMemorySteam);
            writer.Write(prmString);
            // Flush pushes the buffered characters into the stream, and resetting Position lets
            // the caller read from the start.
            writer.Flush();
            l_RetMemorySteam.Position = 0;

            return l_RetMemorySteam;
        }
        #endregion
        
        #region DataRow/Table
        /// <summary>
        /// Cast(copy) all the columns in prmDdSource to prmTargetDataTable
        /// The result DataRow is not attached to any Datatable
        /// </summary>
        /// <param name="prmDrSource"></param>
        /// <param name="prmTargetDataTable"></param>
        /// <returns>un DataRow copy from prmDrSource</returns>
        public static DataRow CopyPropertiesFromDataRowToDataRow(DataRow prmDrSource, DataTable prmTargetDataTable)
        {
            DataRow returnRow;

            // Add all structure of source to target
            if (prmTargetDataTable.Columns.Count == 0)
            {
                // An empty target receives only names and data types from the source schema, not
                // keys, constraints or read-only flags.
                foreach (DataColumn column in prmDrSource.Table.Columns)
                {
                    DataColumn dc = new DataColumn(column.ColumnName, column.DataType);
                    prmTargetDataTable.Columns.Add(dc);
                                        
                }

            }

            returnRow = prmTargetDataTable.NewRow();
            //Copy values only to common columns
            foreach (DataColumn column in prmTargetDataTable.Columns)
            {
                // Only columns that exist in both tables with the same type and are writable in
                // the target are copied; the others keep the new row's defaults.
                if (prmDrSource.Table.Columns.Contains(column.ColumnName) && prmDrSource.Table.Columns[column.ColumnName].DataType == column.DataType && !column.ReadOnly) returnRow[column.ColumnName] = prmDrSource[column.ColumnName];
            }

            
            // The row is created by NewRow but never added, so the caller must call Rows.Add to
            // keep it in the table.
            return returnRow;
        }
        #endregion

    }
}
