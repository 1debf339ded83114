/*
 * Static ADO.NET DataTable helpers that do four things: map rows onto the writable properties of
 * new objects by column name, copy values between two rows by column name, group a table's rows
 * into per-key sub-tables listed in a Key/Data table, and test whether a connection string can be
 * opened. The methods share no state and can be called in any order. The connection test depends
 * on clsHelperMngIns_AdoDataSet.CreateConnection to build the connection.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Reflection;

namespace LorviNor.Helpers.Data
{
    public static class clsHelperMngStat_AdoDataSet
    {
        public static List<TResult> ConvertDataTableToList<TResult>(this DataTable prmdtData, string prmExcludeFields) where TResult : class, new()
        {
            List<TResult> ret = new List<TResult>();
            // Excluded names are matched exactly after splitting on commas, so in "Id, Name" the
            // second entry is " Name" and does not exclude Name.
            string[] arrExcludeFields = prmExcludeFields.Split(',');

            foreach (DataRow currentRow in prmdtData.Rows)
            {
                TResult currentTResult = new TResult();
                foreach (var pro in currentTResult.GetType().GetProperties())
                {
                    if (pro.CanWrite)
                    {
                        if (currentRow.Table.Columns.Contains(pro.Name) && (!arrExcludeFields.Contains(pro.Name)))
                        {
                            // DBNull cells are skipped, so the property keeps whatever the
                            // parameterless constructor gave it.
                            if (currentRow[pro.Name].GetType() != typeof(DBNull))
                            {
                                try
                                {
                                    // The cell value must be assignable to the property type: for
                                    // example, an Int64 column feeding an int property throws, and
                                    // the exception is rethrown unchanged.
                                    pro.SetValue(currentTResult, currentRow[pro.Name], null);
                                }
                                catch
                                {
                                    throw;
                                }
                            }
                        }
                    }
                }
                ret.Add(currentTResult);
            }
            return ret;
        }

        public static DataRow CopyRowData(DataRow prmdrSource, DataRow refdrTarget, string prmHandleColNames="")
        {
            #region Logic
            // When the name list is empty, every column is copied. The IsNullOrEmpty test below
            // matters because splitting an empty string still yields one entry.
            string[] arrHandledColNames = prmHandleColNames.Split(',');
            foreach (DataColumn matchCol in prmdrSource.Table.Columns)
            {
                // Only the source column's ReadOnly flag is checked; a column missing from the
                // target is skipped.
                if (!matchCol.ReadOnly)
                {
                    if (refdrTarget.Table.Columns.Contains(matchCol.ColumnName))
                    {
                        if (string.IsNullOrEmpty(prmHandleColNames) || arrHandledColNames.Contains(matchCol.ColumnName))
                        {
                            refdrTarget[matchCol.ColumnName] = prmdrSource[matchCol.ColumnName];
                        }
                    }
                }
            }
            // The target row is changed in place and handed back for chaining.
            return refdrTarget;
            #endregion
        }

        /// <summary>
        /// Converts given Table to table with columns Key [string] and Data [Datatble]
        /// </summary>
        /// <param name="prdtData"></param>
        /// <param name="prmTableName"></param>
        /// <param name="prmKeyColumn"></param>
        /// <param name="prmSortOrder"></param>
        /// <returns></returns>
        public static DataTable ConvertTableToTableDictionary(DataTable prdtData, string prmTableName, string prmKeyColumn, string prmSortOrder)
        {
            #region Variables
            DataTable dtRet = new DataTable(prmTableName);
            dtRet.Columns.Add("Key");
            dtRet.Columns.Add("Data", typeof(DataTable));

            DataRow drNewDictRow;
            Dictionary<string, DataTable> dictDataRows = new Dictionary<string, DataTable>();
            string keyToCheck;
            DataTable dtTableToAddTo;
            // An empty filter selects every row, ordered by prmSortOrder. Key rows therefore
            // appear in order of first occurrence after sorting: keys B, A, B sorted ascending
            // give A, then B.
            DataRow[] arrDataRowsSorted = prdtData.Select("", prmSortOrder);
            #endregion

            #region Logic
            foreach (DataRow currentRow in arrDataRowsSorted)
            {
                // Keys are compared as strings, so the number 1 and the text "1" fall into the
                // same group.
                keyToCheck = currentRow[prmKeyColumn].ToString();
                if (dictDataRows.ContainsKey(keyToCheck))
                {
                    dtTableToAddTo = dictDataRows[keyToCheck];
                }
                else
                {
                    // Clone copies the schema without rows, so each group table has the source's
                    // columns.
                    dtTableToAddTo = prdtData.Clone();
                    dictDataRows.Add(keyToCheck, dtTableToAddTo);

                    drNewDictRow = dtRet.NewRow();
                    drNewDictRow["Key"] = keyToCheck;
                    drNewDictRow["Data"] = dtTableToAddTo;
                    dtRet.Rows.Add(drNewDictRow);
                }

                DataRow drToSetData = dtTableToAddTo.NewRow();
                // Values are copied into a new row because a DataRow can belong to only one table.
                drToSetData.ItemArray = currentRow.ItemArray;
                dtTableToAddTo.Rows.Add(drToSetData);
            }
            return dtRet;
            #endregion
        }


        public static bool CheckConn(string prmConnStr)
        {
            // Any exception while creating, opening or closing the connection leaves this false.
            bool blRet = false;
            try
            {
                System.Data.Common.DbConnection conn = clsHelperMngIns_AdoDataSet.CreateConnection(prmConnStr);
                conn.Open();
                conn.Close();

                blRet = true;
            }
            catch (Exception)
            {

            }

            return blRet;
        }

    }
}
