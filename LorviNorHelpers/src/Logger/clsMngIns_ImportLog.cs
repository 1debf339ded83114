/*
 * Reads every .txt log file in a folder, turns each delimited row into a DataRow of one shared
 * DataTable, and returns the result sorted and reshaped for display, optionally writing it to a
 * database table. LoadFiles does all the parsing, then picks a sort through the order-by type,
 * using calcOrderByUnionTimeStamp for the merged clock. It then copies the sorted rows into a
 * cloned table and moves known columns to the front with SetColumnInndex. It stores the result in
 * DsData, OutDtLog and OutCurrColumnIndex, and SaveToDB reads DsData, so it can only save after a
 * LoadFiles call has produced at least one row.
 */
using LorviNor.Helpers.Data;
using System;
using System.Linq;
using System.Text;
using System.IO;
using System.Data;
using System.Text.RegularExpressions;

namespace LorviNor.Helpers.Logger
{
    /// <summary>
    /// Holds the result of the last LoadFiles call; each call replaces all three properties rather
    /// than appending to them.
    /// </summary>
    public class clsMngIns_ImportLog
    {
        /// <summary>
        /// Wraps OutDtLog so SaveToDB can pass the whole set to the data layer; stays null until
        /// LoadFiles completes.
        /// </summary>
        public DataSet DsData { get; private set; }
        /// <summary>
        /// The sorted log table, with the added string-formatted time columns, whose table name is
        /// the one passed to LoadFiles.
        /// </summary>
        public DataTable OutDtLog { get; private set; }
        /// <summary>
        /// Number of columns that SetColumnInndex moved to the front, so a caller knows where the
        /// fixed leading columns end.
        /// </summary>
        public int OutCurrColumnIndex { get; private set; }

        public clsMngIns_ImportLog() { }

        /// <summary>
        /// Each delimiter is used as a regular expression pattern, so characters such as | or .
        /// must be escaped by the caller. With save-to-DB on, the column set is fixed by the
        /// database table and unknown fields are dropped; with it off, columns are created from the
        /// field names found in the files.
        /// </summary>
        public void LoadFiles(string prmLogFilesPath
            , string prmFieldsDelimiter
            , string prmValuesDelimiter
            , string prmRowLineDelimiter
            , bool prmIsSaveToDBDuringTheProccess
            , bool prmDeleteBeforeSave
            , string prmConnStr
            , string prmTableName
            , eLogView_OredrByType prmOrderByType)
        {
            // All checks (folder, files, connection) run before any file is read, so a bad
            // argument fails without producing a partial table.
            if (!Directory.Exists(prmLogFilesPath))
            {
                throw new Exception("The input files path is not exist");
            }
            // Only the top folder is searched, and files are processed in the order GetFiles
            // returns them, which is also the order rows are appended before sorting.
            String[] outFilePaths = Directory.GetFiles(prmLogFilesPath, "*.txt");
            if (outFilePaths.Length == 0)
            {
                throw new Exception("The input files path is empty");
            }
            if (prmIsSaveToDBDuringTheProccess)
            {
                if(!clsHelperMngStat_AdoDataSet.CheckConn(prmConnStr))
                {
                    throw new Exception("Connection String Failed");
                }
            }
            DataTable refDtLog;
            if(prmIsSaveToDBDuringTheProccess)
            {
                // The always-false filter returns the table's schema with no rows, so refDtLog
                // starts with the database columns and their types. The name is bracket-quoted
                // first, so dotted names such as schema.table still work.
                string query = string.Format("select * from {0} where 1=2", quoteTableName(prmTableName));
                try
                {
                    using (clsHelperMngIns_AdoDataSet adoManager = new clsHelperMngIns_AdoDataSet(prmConnStr))
                    {
                        refDtLog = adoManager.FillDataTable(query);
                    }
                }
                catch (Exception ex)
                {
                    throw;
                }
            }
            else
            {
                refDtLog = new DataTable();
            }       
            // The name is set in both branches because Clone below keeps it, and it is the name
            // the saved DataSet table carries.
            refDtLog.TableName = prmTableName;

            foreach (string curFilePath in outFilePaths)
            {
                // Each file is read whole with code page 1255 and split into rows; with no match
                // the whole file is one row.
                string fileContent = File.ReadAllText(curFilePath, Encoding.GetEncoding(1255));
                string[] arrRows = Regex.Split(fileContent, prmRowLineDelimiter);
                foreach (string curRow in arrRows)
                {
                    // A new row is built for every split segment but only added when at least one
                    // field was stored, so blank segments, such as the one after a trailing row
                    // delimiter, produce no row.
                    DataRow curDataRow = refDtLog.NewRow(); ;
                    bool isAnyFieldWasInserted = false;
                    string[] arrFields = Regex.Split(curRow, prmFieldsDelimiter);
                    foreach (string curField in arrFields)
                    {
                        string[] arrValues = Regex.Split(curField, prmValuesDelimiter);
                        // A field must split into exactly two parts; for example with "=" as value
                        // delimiter, "StepNumber=5" gives name StepNumber and value 5, while
                        // "a=b=c" or a field with no delimiter is ignored.
                        if (arrValues.Length == 2)
                        {
                            string columnName = arrValues[0];
                            string value = arrValues[1];
                            if (!String.IsNullOrWhiteSpace(columnName))
                            {
                                if (!refDtLog.Columns.Contains(columnName.Trim()))
                                {
                                    // In database mode an unknown field name is skipped, since the
                                    // column would not exist in the target table.
                                    if (prmIsSaveToDBDuringTheProccess)
                                    {
                                        continue;
                                    }
                                    // On first sight of a field its column type is fixed by name,
                                    // compared trimmed and case-insensitively, and the column is
                                    // added under the canonical spelling; any other name becomes a
                                    // string column. Later files cannot change a type once chosen.
                                    if (columnName.Trim().ToLower() == "TimeStamp".Trim().ToLower())
                                    {
                                        refDtLog.Columns.Add("TimeStamp", typeof(DateTime));
                                    }
                                    else if (columnName.Trim().ToLower() == "UTCTimeStamp".Trim().ToLower())
                                    {
                                        refDtLog.Columns.Add("UTCTimeStamp", typeof(DateTime));
                                    }
                                    else if (columnName.Trim().ToLower() == "ServerTimeStamp".Trim().ToLower())
                                    {
                                        refDtLog.Columns.Add("ServerTimeStamp", typeof(DateTime));
                                    }
                                    else if (columnName.Trim().ToLower() == "StepNumber".Trim().ToLower())
                                    {
                                        refDtLog.Columns.Add("StepNumber", typeof(int));
                                    }
                                    else if (columnName.Trim().ToLower() == "ServerGatewayTimeGapInMs".Trim().ToLower())
                                    {
                                        refDtLog.Columns.Add("ServerGatewayTimeGapInMs", typeof(double));
                                    }
                                    else if (columnName.Trim().ToLower() == "ServerGatewayNetworkLatencyInMs".Trim().ToLower())
                                    {
                                        refDtLog.Columns.Add("ServerGatewayNetworkLatencyInMs", typeof(double));
                                    }
                                    else
                                    {
                                        refDtLog.Columns.Add(columnName.Trim(), typeof(string));
                                    }
                                }
                                // Each typed branch also checks the column's actual DataType,
                                // because in database mode the type comes from the table schema
                                // and may differ from the name-based choice made in file mode.
                                if (columnName.Trim().ToLower() == "TimeStamp".Trim().ToLower() && refDtLog.Columns["TimeStamp"].DataType == typeof(DateTime))
                                {
                                    DateTime tmpDateTimeValue;
                                    // The value must match the shared log time stamp format
                                    // exactly; on failure the cell stays empty and the field does
                                    // not count toward keeping the row.
                                    if (DateTime.TryParseExact(value, clsHelperMngBase_Log.TimeStampFormat, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, out tmpDateTimeValue))
                                    {
                                        curDataRow["TimeStamp"] = tmpDateTimeValue;
                                        isAnyFieldWasInserted = true;
                                    }
                                }
                                else if (columnName.Trim().ToLower() == "UTCTimeStamp".Trim().ToLower() && refDtLog.Columns["UTCTimeStamp"].DataType == typeof(DateTime))
                                {
                                    DateTime tmpDateTimeValue;
                                    if (DateTime.TryParseExact(value, clsHelperMngBase_Log.TimeStampFormat, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, out tmpDateTimeValue))
                                    {
                                        curDataRow["UTCTimeStamp"] = tmpDateTimeValue;
                                        isAnyFieldWasInserted = true;
                                    }
                                }
                                else if (columnName.Trim().ToLower() == "ServerTimeStamp".Trim().ToLower() && refDtLog.Columns["ServerTimeStamp"].DataType == typeof(DateTime))
                                {
                                    DateTime tmpDateTimeValue;
                                    if (DateTime.TryParseExact(value, clsHelperMngBase_Log.TimeStampFormat, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, out tmpDateTimeValue))
                                    {
                                        curDataRow["ServerTimeStamp"] = tmpDateTimeValue;
                                        isAnyFieldWasInserted = true;
                                    }
                                }
                                else if (columnName.Trim().ToLower() == "StepNumber".Trim().ToLower() && refDtLog.Columns["StepNumber"].DataType == typeof(int))
                                {
                                    int tmpDateTimeValue;
                                    if (int.TryParse(value, out tmpDateTimeValue))
                                    {
                                        curDataRow["StepNumber"] = tmpDateTimeValue;
                                        isAnyFieldWasInserted = true;
                                    }
                                }
                                else if (refDtLog.Columns[columnName.Trim()].DataType == typeof(double))
                                {
                                    double tmpDoubleValue;
                                    if (double.TryParse(value, out tmpDoubleValue))
                                    {
                                        curDataRow[columnName.Trim()] = tmpDoubleValue;
                                        isAnyFieldWasInserted = true;
                                    }
                                }
                                else
                                {
                                    // Every other column receives the trimmed text, and an empty
                                    // value still counts as a stored field.
                                    curDataRow[columnName.Trim()] = value.Trim(); ;
                                    isAnyFieldWasInserted = true;
                                }
                            }
                        }
                    }
                    if (isAnyFieldWasInserted)
                    {
                        refDtLog.Rows.Add(curDataRow);
                    }
                }
            }

            // Clone copies the columns but no rows, and it happens before sorting, which is why
            // the union sort must add its new columns to both tables so the ItemArray copy below
            // lines up.
            DataTable sortedDtLog = refDtLog.Clone();
            // Starts as null so the server-time case can tell whether a primary key has been
            // chosen yet.
            var orderedRows = (OrderedEnumerableRowCollection<DataRow>)null;
            switch (prmOrderByType)
            {
                case eLogView_OredrByType.UnionTimeStamp:
                    orderedRows = calcOrderByUnionTimeStamp(refDtLog, sortedDtLog, orderedRows);
                    break;
                // Builds a composite key from whichever of ServerTimeStamp, StepNumber and
                // TimeStamp exist, in that priority; for example with only StepNumber and
                // TimeStamp present, rows sort by StepNumber, then by TimeStamp.
                case eLogView_OredrByType.ServerTimeStampAndStepNumber:
                    if (refDtLog.Columns.Contains("ServerTimeStamp"))
                    {
                        orderedRows = refDtLog.AsEnumerable().OrderBy(e => clsHelperMngStat_Convert.ChkNullDate(e["ServerTimeStamp"]));
                    }
                    if (refDtLog.Columns.Contains("StepNumber"))
                    {
                        if (orderedRows == null)
                        {
                            orderedRows = refDtLog.AsEnumerable().OrderBy(e => clsHelperMngStat_Convert.ChkNullInt(e["StepNumber"]));
                        }
                        else
                        {
                            orderedRows = orderedRows.ThenBy(e => clsHelperMngStat_Convert.ChkNullInt(e["StepNumber"]));
                        }
                    }
                    if (refDtLog.Columns.Contains("TimeStamp"))
                    {
                        if (orderedRows == null)
                        {
                            orderedRows = refDtLog.AsEnumerable().OrderBy(e => clsHelperMngStat_Convert.ChkNullDate(e["TimeStamp"]));
                        }
                        else
                        {
                            orderedRows = orderedRows.ThenBy(e => clsHelperMngStat_Convert.ChkNullDate(e["TimeStamp"]));
                        }
                    }
                    // Falls back to a constant key, so that orderedRows is never null and the copy
                    // loop still runs when none of the three columns exists.
                    if (orderedRows == null)
                    {
                        orderedRows = refDtLog.AsEnumerable().OrderBy(e => 0);
                    }
                    break;
                case eLogView_OredrByType.UTCTimeStamp:
                    if (!refDtLog.Columns.Contains("UTCTimeStamp"))
                    {
                        throw new Exception("Cannot order by UTCTimeStamp becuase the logs files does not contain UTCTimeStamp field.");
                    }
                    orderedRows = refDtLog.AsEnumerable().OrderBy(e => clsHelperMngStat_Convert.ChkNullDate(e["UTCTimeStamp"]));
                    break;
                // This case and the default both read the TimeStamp column directly, so the files
                // are expected to contain it.
                case eLogView_OredrByType.LocalTimeStamp:
                    orderedRows = refDtLog.AsEnumerable().OrderBy(e => clsHelperMngStat_Convert.ChkNullDate(e["TimeStamp"]));
                    break;
                case eLogView_OredrByType.None:
                default:
                    orderedRows = refDtLog.AsEnumerable().OrderBy(e => clsHelperMngStat_Convert.ChkNullDate(e["TimeStamp"]));
                    break;
            }

            // Rows are copied by ItemArray into new rows in sorted order, because a DataRow can
            // belong to only one table.
            foreach (var curOrderRow in orderedRows)
            {
                DataRow curNewRow = sortedDtLog.NewRow();
                curNewRow.ItemArray = curOrderRow.ItemArray;
                sortedDtLog.Rows.Add(curNewRow);
            }

            // The three time-text columns are always added, even when the matching DateTime column
            // is missing, in which case they stay empty.
            sortedDtLog.Columns.Add("UTCTimeStampStr", typeof(string));
            sortedDtLog.Columns.Add("TimeStampStr", typeof(string));
            sortedDtLog.Columns.Add("ServerTimeStampStr", typeof(string));
            // Guarded because the log files, or the database schema, may already supply this
            // column; the text column beside it is not filled here.
            if (!sortedDtLog.Columns.Contains("DiffFromPrevEventInMs"))
            {
                sortedDtLog.Columns.Add("DiffFromPrevEventInMs", typeof(double));
            }
            sortedDtLog.Columns.Add("DiffFromPrevEventInMsStr", typeof(string));

            // Known columns are moved to the front in this order; missing ones are skipped without
            // using up a position, so the final count equals how many were found.
            int currColumnIndex = 0;
            SetColumnInndex("RuntimeMode", ref sortedDtLog, ref currColumnIndex);
            SetColumnInndex("UnionTimeStampStr", ref sortedDtLog, ref currColumnIndex);
            SetColumnInndex("UTCTimeStampStr", ref sortedDtLog, ref currColumnIndex);
            SetColumnInndex("ServerTimeStampStr", ref sortedDtLog, ref currColumnIndex);
            SetColumnInndex("StepNumber", ref sortedDtLog, ref currColumnIndex);
            SetColumnInndex("TimeStampStr", ref sortedDtLog, ref currColumnIndex);
            SetColumnInndex("LogActionTypeStr", ref sortedDtLog, ref currColumnIndex);
            SetColumnInndex("InfoMessage", ref sortedDtLog, ref currColumnIndex);
            SetColumnInndex("UserName", ref sortedDtLog, ref currColumnIndex);
            SetColumnInndex("UserToken", ref sortedDtLog, ref currColumnIndex);
            SetColumnInndex("HouseNumber", ref sortedDtLog, ref currColumnIndex);
            SetColumnInndex("CommandID", ref sortedDtLog, ref currColumnIndex);
            SetColumnInndex("SignalR_Request_GatewayName", ref sortedDtLog, ref currColumnIndex);
            SetColumnInndex("SignalR_Request_WebMethodName", ref sortedDtLog, ref currColumnIndex);
            SetColumnInndex("SignalR_Request_GatewayMethodName", ref sortedDtLog, ref currColumnIndex);
            SetColumnInndex("SignalR_Request_RequestID", ref sortedDtLog, ref currColumnIndex);

            foreach (DataRow curSortDataRow in sortedDtLog.Rows)
            {
                // Checks the source table, whose columns the sorted table shares through Clone.
                // Each present DateTime column is rendered day-first with four fraction digits,
                // for example 05/03/2024 14:07:09.1234.
                if (refDtLog.Columns.Contains("TimeStamp"))
                {
                    DateTime curTimestamp = clsHelperMngStat_Convert.ChkNullDate(curSortDataRow["TimeStamp"]);
                    curSortDataRow["TimeStampStr"] = curTimestamp.ToString("dd/MM/yyyy HH:mm:ss.ffff");
                }
                if (refDtLog.Columns.Contains("UTCTimeStamp"))
                {
                    DateTime curTimestamp = clsHelperMngStat_Convert.ChkNullDate(curSortDataRow["UTCTimeStamp"]);
                    curSortDataRow["UTCTimeStampStr"] = curTimestamp.ToString("dd/MM/yyyy HH:mm:ss.ffff");
                }
                if (refDtLog.Columns.Contains("ServerTimeStamp"))
                {
                    DateTime curTimestamp = clsHelperMngStat_Convert.ChkNullDate(curSortDataRow["ServerTimeStamp"]);
                    curSortDataRow["ServerTimeStampStr"] = curTimestamp.ToString("dd/MM/yyyy HH:mm:ss.ffff");
                }
                if (refDtLog.Columns.Contains("UnionTimeStamp"))
                {
                    DateTime curTimestamp = clsHelperMngStat_Convert.ChkNullDate(curSortDataRow["UnionTimeStamp"]);
                    curSortDataRow["UnionTimeStampStr"] = curTimestamp.ToString("dd/MM/yyyy HH:mm:ss.ffff");
                }
            }
            OutDtLog = sortedDtLog;
            DsData = new DataSet();
            DsData.Tables.Add(OutDtLog);
            OutCurrColumnIndex = currColumnIndex;
            // Saving happens only after DsData is set, because SaveToDB reads from it.
            if (prmIsSaveToDBDuringTheProccess)
            {
                SaveToDB(prmConnStr, prmTableName, prmDeleteBeforeSave);
            }
        }

        /// <summary>
        /// Requires RuntimeMode and both gateway timing columns, then adds UnionTimeStamp and its
        /// text column to both tables so the later row copy matches. Rows are scanned in file
        /// order, and the gap and latency are carried forward from the last row where both are
        /// positive. Before any such row both stay 0, so gateway times are unchanged.
        /// </summary>
        private static OrderedEnumerableRowCollection<DataRow> calcOrderByUnionTimeStamp(DataTable dtTemp, DataTable sortedDtLog, OrderedEnumerableRowCollection<DataRow> orderedRows)
        {
            if (!dtTemp.Columns.Contains("RuntimeMode"))
            {
                throw new Exception("Cannot order by UnionTimeStamp becuase the logs files does not contain RuntimeMode field.");
            }
            if (!dtTemp.Columns.Contains("ServerGatewayTimeGapInMs"))
            {
                throw new Exception("Cannot order by UnionTimeStamp becuase the logs files does not contain ServerGatewayTimeGapInMs field.");
            }
            if (!dtTemp.Columns.Contains("ServerGatewayNetworkLatencyInMs"))
            {
                throw new Exception("Cannot order by UnionTimeStamp becuase the logs files does not contain ServerGatewayNetworkLatencyInMs field.");
            }

            dtTemp.Columns.Add("UnionTimeStamp", typeof(DateTime));
            dtTemp.Columns.Add("UnionTimeStampStr", typeof(string));
            sortedDtLog.Columns.Add("UnionTimeStamp", typeof(DateTime));
            sortedDtLog.Columns.Add("UnionTimeStampStr", typeof(string));

            double lstKnownServerGatewayTimeGapInMs = 0;
            double lstKnownServerGatewayNetworkLatencyInMs = 0;
            foreach (DataRow curDataRow in dtTemp.Rows)
            {
                double cerServerGatewayTimeGapInMs = clsHelperMngStat_Convert.ChkNullNum(curDataRow["ServerGatewayTimeGapInMs"]);
                double cerServerGatewayNetworkLatencyInMs = clsHelperMngStat_Convert.ChkNullNum(curDataRow["ServerGatewayNetworkLatencyInMs"]);

                if (cerServerGatewayTimeGapInMs > 0 && cerServerGatewayNetworkLatencyInMs > 0)
                {
                    lstKnownServerGatewayTimeGapInMs = cerServerGatewayTimeGapInMs;
                    lstKnownServerGatewayNetworkLatencyInMs = cerServerGatewayNetworkLatencyInMs;
                }
                switch (clsHelperMngStat_Convert.ChkNullStr(curDataRow["RuntimeMode"]))
                {
                    case "Web":
                        curDataRow["UnionTimeStamp"] = curDataRow["TimeStamp"];
                        break;
                    // Gateway times are shifted onto the server clock by gap minus latency; for
                    // example TimeStamp 10:00:00.000 with gap 500 and latency 20 becomes
                    // 10:00:00.480. Every other mode copies TimeStamp as is.
                    case "Gateway":
                        DateTime dateTimeValue = clsHelperMngStat_Convert.ChkNullDate(curDataRow["TimeStamp"]);
                        curDataRow["UnionTimeStamp"] = dateTimeValue.AddMilliseconds(lstKnownServerGatewayTimeGapInMs - lstKnownServerGatewayNetworkLatencyInMs);
                        break;
                    case "TouchController":
                        curDataRow["UnionTimeStamp"] = curDataRow["TimeStamp"];
                        break;
                    default:
                        curDataRow["UnionTimeStamp"] = curDataRow["TimeStamp"];
                        break;
                }
            }
            // The sort is built over the source table, which now holds the computed
            // UnionTimeStamp, and the caller enumerates it.
            orderedRows = dtTemp.AsEnumerable().OrderBy(e => clsHelperMngStat_Convert.ChkNullDate(e["UnionTimeStamp"]));
            return orderedRows;
        }

        /// <summary>
        /// Wraps each dotted part in brackets after stripping existing ones and doubling any inner
        /// closing bracket; for example "dbo.My]Log" becomes "[dbo].[My]]Log]" and "[dbo].[Log]"
        /// stays the same. A null or blank name is returned unchanged.
        /// </summary>
        private static string quoteTableName(string prmTableName)
        {
            if (String.IsNullOrWhiteSpace(prmTableName))
            {
                return prmTableName;
            }
            return String.Join(".", prmTableName.Split('.').Select(p => "[" + p.Trim().Trim('[', ']').Replace("]", "]]") + "]"));
        }

        /// <summary>
        /// Places the named column at the current position and advances the counter only when the
        /// column exists, so repeated calls pack the found columns into consecutive leading
        /// positions.
        /// </summary>
        public static void SetColumnInndex(string prmColumnName, ref DataTable refDtLog, ref int refCurrColumnInd)
        {
            if (refDtLog.Columns.Contains(prmColumnName))
            {
                refDtLog.Columns[prmColumnName].SetOrdinal(refCurrColumnInd);
                refCurrColumnInd++;
            }
        }

        /// <summary>
        /// Works on DsData from the last LoadFiles call and refuses to run when it has no rows.
        /// When asked, the table is truncated before the rows are written, so a failure during the
        /// write can leave it empty.
        /// </summary>
        public void SaveToDB(string prmConnStr, string prmTableName, bool prmDeleteBeforeSave)
        {
            if (!clsHelperMngStat_AdoDataSet.CheckConn(prmConnStr))
            {
                throw new Exception("Connection String Failed");
            }
            if(DsData == null || DsData.Tables.Count == 0 || DsData.Tables[0].Rows.Count == 0)
            {
                throw new Exception("No data to dave");
            }
            try
            {                
                using (clsHelperMngIns_AdoDataSet adoManager = new clsHelperMngIns_AdoDataSet(prmConnStr))
                {
                    if(prmDeleteBeforeSave)
                    {
                        adoManager.TruncateTable(prmTableName);
                    }
                    adoManager.UpdateMultipleDataTables(DsData);
                }
            }
            catch (Exception ex)
            {
                throw;
            }
        }
    }
}
