/*
 * Extension and static helpers for ADO.NET data: mapping DataTable rows onto objects by matching
 * property and column names, copying column values between rows, grouping a table's rows into
 * per-key sub-tables, and testing whether a connection string can be opened. The methods do not
 * call one another and share no state; only CheckConn depends on another class, for building its
 * connection.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.Reflection;
using System.Data.OleDb;
using System.Data.Entity;

namespace DalraZo.Helpers.Data
{
    public static class clsHelperMngStat_AdoDataSet
    {

        #region " ADONet extension "

        /// <summary>
        /// Builds one new TResult per row, in row order, and sets each writable property whose name
        /// matches a column exactly.
        /// </summary>
        public static List<TResult> ConvertDataTableToList<TResult>(this DataTable prmdtData, string prmExcludeFields)
        where TResult : class, new()
        {
            var data = new List<TResult>();
            // Names are split on commas without trimming, so "A, B" excludes "A" and " B" but not
            // "B".
            string[] fieldsToExclude = prmExcludeFields.Split(new char[] { ',' });
            foreach (DataRow dataRow in prmdtData.Rows)
            {
                var instance = new TResult();
                foreach (var pInfo in instance.GetType().GetProperties())
                {
                    if (pInfo.CanWrite)
                    {
                        if (dataRow.Table.Columns.Contains(pInfo.Name) && (fieldsToExclude.Contains(pInfo.Name) == false))
                        {
                            // DBNull values are skipped, so the property keeps whatever the
                            // parameterless constructor gave it.
                            if (dataRow[pInfo.Name].GetType() != typeof(System.DBNull))
                            {
                                try
                                {
                                    // A value whose type does not fit the property throws here and
                                    // ends the whole conversion.
                                    pInfo.SetValue(instance, dataRow[pInfo.Name], null);
                                }
                                catch
                                {
                                    throw;
                                }
                            }
                        }
                    }
                }
                data.Add(instance);
            }
            return data;
        }

        /// <summary>
        /// Copies matching, non-read-only source columns into the target row and returns that same
        /// target row.
        /// </summary>
        public static DataRow CopyRowData(DataRow prmdrSource, DataRow refdrTarget, string prmHandleColNames = "")
        {
            string[] strcolumns = prmHandleColNames.Split(new char[] { ',' });
            foreach (DataColumn dc in prmdrSource.Table.Columns)
            {
                if (!dc.ReadOnly)
                {
                    if (refdrTarget.Table.Columns.Contains(dc.ColumnName))
                    {
                        // An empty list splits to a single empty name, so this check is what makes
                        // "" mean every column.
                        if (string.IsNullOrEmpty(prmHandleColNames) ||
                        (strcolumns.Contains(dc.ColumnName)))
                        {
                            refdrTarget[dc.ColumnName] = prmdrSource[dc.ColumnName];
                        }
                    }
                }
            }

            return refdrTarget;
        }

        #endregion " ADONet extension "

        #region " Convertes "

        /// <summary>
        /// Groups rows by the string form of the key column into a table with columns Key and Data,
        /// one row per distinct key.
        /// </summary>
        public static DataTable ConvertTableToTableDictionary(DataTable prdtData, string prmTableName, string prmKeyColumn, string prmSortOrder)
        {
            //Create result table with dictionary fields
            DataTable dicResult = new DataTable(prmTableName);
            dicResult.Columns.Add("Key");
            dicResult.Columns.Add("Data", typeof(DataTable));
            DataRow drResultNewRow;


            //Create dictionary
            Dictionary<string, DataTable> dicDataDictioanry = new Dictionary<string, DataTable>();
            string strDicKey;
            DataTable dtDicResultData;

            //Sort rows object datatable prdtData according prmSortOrder
            DataRow[] rowsSorted = prdtData.Select("", prmSortOrder);

            foreach (DataRow dr in rowsSorted)
            {
                //get the key
                strDicKey = dr[prmKeyColumn].ToString();

                // Keys are compared as strings, so a DBNull key groups with other empty-string
                // keys.
                if (dicDataDictioanry.ContainsKey(strDicKey))
                {
                    //search result table by key
                    dtDicResultData = dicDataDictioanry[strDicKey];
                }
                else
                {
                    //a new DataTable
                    dtDicResultData = prdtData.Clone();
                    //New dictionary object
                    dicDataDictioanry.Add(strDicKey, dtDicResultData);

                    //New dicResult object
                    drResultNewRow = dicResult.NewRow();
                    drResultNewRow["Key"] = strDicKey;
                    drResultNewRow["Data"] = dtDicResultData;
                    //Add to dicResult
                    dicResult.Rows.Add(drResultNewRow);
                }

                //Fill data table      
                DataRow newRow = dtDicResultData.NewRow();
                // Copying ItemArray into a new row is required because a DataRow cannot be added
                // to a second table. Example: sorted keys A, B, A give Key rows A then B, and A's
                // table holds two rows.
                newRow.ItemArray = dr.ItemArray;
                dtDicResultData.Rows.Add(newRow);

            }
            return dicResult;

        }

        #endregion " Convertes "

        /// <summary>
        /// Opens and then closes a connection built from the string; any exception during creation
        /// or opening returns false.
        /// </summary>
        public static bool CheckConn(string prmConnStr)
        {
            bool isConnectionOK = false;
            try
            {
                System.Data.Common.DbConnection conn = clsHelperMngIns_AdoDataSet.CreateConnection(prmConnStr);

                conn.Open();
                conn.Close();
                isConnectionOK = true;
            }
            catch (Exception)
            {
            }
            return isConnectionOK;
        }

    }
}
