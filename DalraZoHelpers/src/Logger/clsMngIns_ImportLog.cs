/*
 * Reads key/value log lines from every .txt file in a folder into a DataTable, sorts the rows by a
 * chosen timestamp scheme, adds gateway-name, formatted-time and running-ID columns, and can write
 * the result to a database table. LoadFiles drives the whole flow. It builds the table either from
 * the target table's schema or from the keys it finds, and fills it. It calls
 * calcOrderByUnionTimeStamp for union ordering and resolveGatewayNames after sorting, then uses
 * SetColumnInndex to move known columns to the front. Its results are kept in DsData, OutDtLog and
 * OutCurrColumnIndex, which SaveToDB reads, so SaveToDB only has data to write after LoadFiles has
 * run on the same instance.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using DalraZo.Helpers.Data;


namespace DalraZo.Helpers.Logger
{
    /// <summary>
    /// Each LoadFiles call that gets past sorting replaces all three output properties, so an
    /// instance holds only the latest load.
    /// </summary>
    public class clsMngIns_ImportLog
    {
        /// <summary>
        /// Exact pattern that TimeStamp, UTCTimeStamp and ServerTimeStamp values must match, with
        /// seven fractional-second digits and invariant culture. A value that fails to parse leaves
        /// the cell empty and does not count toward keeping the row. Because this is a public
        /// static field, changing it affects every instance.
        /// </summary>
        public static string TimeStampFormat = "dd/MM/yyyy HH:mm:ss.fffffff";

        /// <summary>
        /// Wraps OutDtLog for SaveToDB, which passes it to the ADO helper; it stays null until a
        /// LoadFiles call reaches its end.
        /// </summary>
        public DataSet DsData { get; private set; }
        public DataTable OutDtLog { get; private set; }
        /// <summary>
        /// Number of columns SetColumnInndex moved to the front, which is also the ordinal of the
        /// first column after that fixed block.
        /// </summary>
        public int OutCurrColumnIndex{ get; private set; }



        /// <summary>
        /// Nothing is prepared here; all state comes from LoadFiles.
        /// </summary>
        public clsMngIns_ImportLog()
        {
        }



        /// <summary>
        /// The three delimiters are regular-expression patterns passed to Regex.Split, so
        /// characters such as | or . act as pattern syntax, not as literals. Text is split by rows,
        /// then fields, then name/value; with row \n, field ; and value =, the line
        /// StepNumber=3;InfoMessage=ok yields two fields. With prmIsSaveToDBDuringTheProccess set,
        /// the target table's schema decides which keys are kept and the result is saved at the
        /// end.
        /// </summary>
        public void LoadFiles(string prmLogFilesPath, string prmFieldsDelimiter, string prmValuesDelimiter, string prmRowLineDelimiter, bool prmIsSaveToDBDuringTheProccess, bool prmDeleteBeforeSave, string prmConnStr, string prmTableName, eLogView_OredrByType prmOrderByType)
        {
            // Fails before any work when the folder is missing or holds no .txt files; GetFiles
            // searches only the top folder, not subfolders.
            if (Directory.Exists(prmLogFilesPath) == false)
            {
                throw new Exception("The input files path is not exist");
            }


            string[] files = Directory.GetFiles(prmLogFilesPath, "*.txt");
            if (files.Length == 0)
            {
                throw new Exception("The input files path is empty");
            }

            //check Connection
            if (prmIsSaveToDBDuringTheProccess)
            {
                // The connection is tested up front so a bad string fails before any file is read.
                if (clsHelperMngStat_AdoDataSet.CheckConn(prmConnStr) == false)
                {
                    throw new Exception("Connection String Failed");
                }
            }

            DataTable dtTemp;
            //===========================1 - create temp table
            if (prmIsSaveToDBDuringTheProccess)
            {
                // Only word characters, dots and square brackets pass, because the name is pasted
                // into the SQL text below; a null name fails this check.
                if (!Regex.IsMatch(prmTableName ?? string.Empty, @"^[\w\.\[\]]+$"))
                {
                    throw new Exception("Invalid table name");
                }
                // The always-false filter returns no rows, so the fill yields only the target
                // table's columns and types, which then serve as the list of accepted keys.
                string strGenSentence = string.Format("select * from {0} where 1=2", prmTableName);
                try
                {
                    using (clsHelperMngIns_AdoDataSet uHelperAdo = new clsHelperMngIns_AdoDataSet(prmConnStr))
                    {
                        dtTemp = uHelperAdo.FillDataTable(strGenSentence);
                    }
                }
                catch (Exception ex)
                {
                    // Rethrowing with a bare throw keeps the original stack trace.
                    throw;
                }
            }
            else
            {
                // Without a database the table starts with no columns; each column is created the
                // first time its key appears in a file.
                dtTemp = new DataTable();
            }
            dtTemp.TableName = prmTableName;
            //===========================2 - insert to temp table/ create temp memory table
            foreach (string file in files)
            {
                string data = File.ReadAllText(file, Encoding.GetEncoding(1255)); //1255 - hebrew
                string[] rowsLines;

                // Blank pieces, such as the one after a trailing row delimiter, produce no valid
                // field and therefore no row.
                rowsLines = Regex.Split(data, prmRowLineDelimiter);

                foreach (string rowLine in rowsLines)
                {
                    DataRow dr = dtTemp.NewRow();
                    // Records whether any field of this line was stored; lines with none, such as
                    // blank lines or lines whose values all fail to parse, are dropped below.
                    bool isAtleastOne = false;
                    string[] fieldsInRowLine = Regex.Split(rowLine, prmFieldsDelimiter);
                    foreach (string fieldInRowLine in fieldsInRowLine)
                    {
                        string[] colData = Regex.Split(fieldInRowLine, prmValuesDelimiter);
                        // A field with no value delimiter, or with more than one, is ignored, so a
                        // value must not contain the value delimiter.
                        if (colData.Length == 2)
                        {
                            string colName = colData[0];
                            string ColValue = colData[1];
                            if (!String.IsNullOrWhiteSpace(colName))
                            {
                                if (!dtTemp.Columns.Contains(colName.Trim()))
                                {
                                    // In memory mode a new name creates a column: the six known
                                    // names get typed columns, matched case-insensitively, and any
                                    // other name becomes a string column under its trimmed name.
                                    // In database mode an unknown name is skipped, because the
                                    // continue moves on to the next field of the same line.
                                    if (prmIsSaveToDBDuringTheProccess == false)
                                    {
                                        if (colName.Trim().ToLower() == "TimeStamp".Trim().ToLower())
                                        {
                                            dtTemp.Columns.Add("TimeStamp", typeof(DateTime));
                                        }
                                        else if (colName.Trim().ToLower() == "UTCTimeStamp".Trim().ToLower())
                                        {
                                            dtTemp.Columns.Add("UTCTimeStamp", typeof(DateTime));
                                        }
                                        else if (colName.Trim().ToLower() == "ServerTimeStamp".Trim().ToLower())
                                        {
                                            dtTemp.Columns.Add("ServerTimeStamp", typeof(DateTime));
                                        }
                                            
                                       
                                        else if (colName.Trim().ToLower() == "StepNumber".Trim().ToLower())
                                        {
                                            dtTemp.Columns.Add("StepNumber", typeof(int));
                                        }
                                        else if (colName.Trim().ToLower() == "ServerGatewayTimeGapInMs".Trim().ToLower())
                                        {
                                            dtTemp.Columns.Add("ServerGatewayTimeGapInMs", typeof(double));
                                        }
                                        else if (colName.Trim().ToLower() == "ServerGatewayNetworkLatencyInMs".Trim().ToLower())
                                        {
                                            dtTemp.Columns.Add("ServerGatewayNetworkLatencyInMs", typeof(double));
                                        }
                                        else
                                        {
                                            dtTemp.Columns.Add(colName.Trim(), typeof(string));
                                        }
                                    }
                                    else
                                    {
                                        continue;
                                    }
                                }

                                //-----------------------------------------
                                if (colName.Trim().ToLower() == "TimeStamp".Trim().ToLower() && dtTemp.Columns["TimeStamp"].DataType == typeof(DateTime))
                                {
                                    DateTime tm;
                                    if (DateTime.TryParseExact(ColValue, TimeStampFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, out tm))
                                    {
                                        dr["TimeStamp"] = tm;
                                        isAtleastOne = true;
                                    }
                                }
                                else if (colName.Trim().ToLower() == "UTCTimeStamp".Trim().ToLower() && dtTemp.Columns["UTCTimeStamp"].DataType == typeof(DateTime))
                                {
                                    DateTime tm;
                                    if (DateTime.TryParseExact(ColValue, TimeStampFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, out tm))
                                    {
                                        dr["UTCTimeStamp"] = tm;
                                        isAtleastOne = true;
                                    }
                                }
                                else if(colName.Trim().ToLower() == "ServerTimeStamp".Trim().ToLower() && dtTemp.Columns["ServerTimeStamp"].DataType == typeof(DateTime))
                                {
                                    DateTime tm;
                                    if (DateTime.TryParseExact(ColValue, TimeStampFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, out tm))
                                    {
                                        dr["ServerTimeStamp"] = tm;
                                        isAtleastOne = true;
                                    }
                                }
                                    
                                
                                else if (colName.Trim().ToLower() == "StepNumber".Trim().ToLower() && dtTemp.Columns["StepNumber"].DataType == typeof(int))
                                {
                                    int num;
                                    // int.TryParse uses the current culture; a non-integer leaves
                                    // the cell empty and does not mark the row as used.
                                    if (int.TryParse(ColValue, out num))
                                    {
                                        dr["StepNumber"] = num;
                                        isAtleastOne = true;
                                    }
                                }
                                else
                                {
                                    // All other columns, including the two double columns, receive
                                    // the trimmed text and leave conversion to the column's type
                                    // to the DataTable. A later field with the same name on one
                                    // line overwrites the earlier value.
                                    dr[colName.Trim()] = ColValue.Trim(); ;
                                    isAtleastOne = true;
                                }
                                //-----------------------------------------

                            }
                        }
                    }
                    if (isAtleastOne == true)
                    {
                        dtTemp.Rows.Add(dr);
                    }

                }
            }
            //===========================4 - sort data

            DataTable sortedDtLog = dtTemp.Clone();
            // sortedDtLog was cloned from dtTemp with the same columns and no rows; the ordering
            // chosen here is lazy and runs only in the copy loop below.
            OrderedEnumerableRowCollection<DataRow> orderedRows = null;
            switch (prmOrderByType)
            {
                // Union ordering adds UnionTimeStamp columns to both tables, which is why the
                // clone is made first and passed in, so the columns still line up.
                case eLogView_OredrByType.UnionTimeStamp:
                    orderedRows = calcOrderByUnionTimeStamp(dtTemp, sortedDtLog, orderedRows);
                    break;
                // Builds a multi-key sort from whichever of ServerTimeStamp, StepNumber and
                // TimeStamp exist, in that priority: the first present column starts OrderBy and
                // each later one adds ThenBy. For example, with only StepNumber and TimeStamp
                // present, rows sort by step and ties by local time.
                case eLogView_OredrByType.ServerTimeStampAndStepNumber:
                    if (dtTemp.Columns.Contains("ServerTimeStamp"))
                    {
                        orderedRows = dtTemp.AsEnumerable().OrderBy(e => clsHelperMngStat_Convert.ChkNullDate(e["ServerTimeStamp"]));
                    }
                    if (dtTemp.Columns.Contains("StepNumber"))
                    {
                        if (orderedRows == null)
                        {
                            orderedRows = dtTemp.AsEnumerable().OrderBy(e => clsHelperMngStat_Convert.ChkNullInt(e["StepNumber"]));
                        }
                        else
                        {
                            orderedRows = orderedRows.ThenBy(e => clsHelperMngStat_Convert.ChkNullInt(e["StepNumber"]));
                        }

                    }
                    if (dtTemp.Columns.Contains("TimeStamp"))
                    {
                        if (orderedRows == null)
                        {
                            orderedRows = dtTemp.AsEnumerable().OrderBy(e => clsHelperMngStat_Convert.ChkNullDate(e["TimeStamp"]));
                        }
                        else
                        {
                            orderedRows = orderedRows.ThenBy(e => clsHelperMngStat_Convert.ChkNullDate(e["TimeStamp"]));
                        }

                    }
                    break;
                case eLogView_OredrByType.UTCTimeStamp:
                    //-- dtTemp must contain "UTCTimeStamp"
                    if (!dtTemp.Columns.Contains("UTCTimeStamp"))
                    {
                        throw new Exception("Cannot order by UTCTimeStamp becuase the logs files does not contain UTCTimeStamp field.");
                    }
                    orderedRows = dtTemp.AsEnumerable().OrderBy(e => clsHelperMngStat_Convert.ChkNullDate(e["UTCTimeStamp"]));
                    break;
                // Local and default ordering both read TimeStamp, so the files must supply it;
                // reading a missing column throws once the sort is enumerated.
                case eLogView_OredrByType.LocalTimeStamp:
                    orderedRows = dtTemp.AsEnumerable().OrderBy(e => clsHelperMngStat_Convert.ChkNullDate(e["TimeStamp"]));
                    break;
                case eLogView_OredrByType.None:
                default:
                    orderedRows = dtTemp.AsEnumerable().OrderBy(e => clsHelperMngStat_Convert.ChkNullDate(e["TimeStamp"]));
                    break;
            }
            
            // Rows are copied by value because the ordered rows still belong to dtTemp; ItemArray
            // carries every column, including the union columns in that mode.
            foreach (DataRow dataRow in orderedRows)
            {
                DataRow newrow = sortedDtLog.NewRow();
                newrow.ItemArray = dataRow.ItemArray;
                sortedDtLog.Rows.Add(newrow);
            }

            // These columns are added after the copy, so they start empty and are filled only
            // where resolveGatewayNames finds a match; with no type given they are string columns.
            sortedDtLog.Columns.Add("Union_GatewaySignalRConnectionId");
            sortedDtLog.Columns.Add("Union_GatewayName");
            sortedDtLog.Columns.Add("Union_GatewayAliasName");
            resolveGatewayNames(sortedDtLog);

            // UnionTimeStampStr is not added here; only calcOrderByUnionTimeStamp creates it, in
            // union mode.
            sortedDtLog.Columns.Add("UTCTimeStampStr", typeof(string));
            sortedDtLog.Columns.Add("TimeStampStr", typeof(string));
            sortedDtLog.Columns.Add("ServerTimeStampStr", typeof(string));
            // DiffFromPrevEventInMs may already come from the files or the table schema, so it is
            // added only when missing, while its Str companion is always added.
            if (!sortedDtLog.Columns.Contains("DiffFromPrevEventInMs"))
            {
                sortedDtLog.Columns.Add("DiffFromPrevEventInMs", typeof(double));
            }
            sortedDtLog.Columns.Add("DiffFromPrevEventInMsStr", typeof(string));

            //RecordCounter
            DataColumn dcRecordCounter = new DataColumn();
            dcRecordCounter.ColumnName = "LogEventID";
            dcRecordCounter.DataType = typeof(int);
            // The loop below overwrites every row's value with its position in sorted order.
            dcRecordCounter.AutoIncrement = true;
            sortedDtLog.Columns.Add(dcRecordCounter);


            // Each listed column that exists is moved to the next front position, and absent names
            // are skipped without using a slot. For example, if RuntimeMode is missing, LogEventID
            // gets 0 and the next present column, UnionTimeStampStr or else UTCTimeStampStr, gets
            // 1. The final count becomes OutCurrColumnIndex.
            int currColumnInd = 0;
            SetColumnInndex("LogEventID", ref sortedDtLog, ref currColumnInd);
            SetColumnInndex("RuntimeMode", ref sortedDtLog, ref currColumnInd);
            SetColumnInndex("UnionTimeStampStr", ref sortedDtLog, ref currColumnInd);
            SetColumnInndex("UTCTimeStampStr", ref sortedDtLog, ref currColumnInd);
            SetColumnInndex("ServerTimeStampStr", ref sortedDtLog, ref currColumnInd);
            SetColumnInndex("StepNumber", ref sortedDtLog, ref currColumnInd);
            SetColumnInndex("TimeStampStr", ref sortedDtLog, ref currColumnInd);
            SetColumnInndex("LogActionTypeStr", ref sortedDtLog, ref currColumnInd);
            SetColumnInndex("InfoMessage", ref sortedDtLog, ref currColumnInd);
            SetColumnInndex("UserName", ref sortedDtLog, ref currColumnInd);
            SetColumnInndex("UserToken", ref sortedDtLog, ref currColumnInd);
            SetColumnInndex("HouseNumber", ref sortedDtLog, ref currColumnInd);
            SetColumnInndex("CommandID", ref sortedDtLog, ref currColumnInd);
            SetColumnInndex("Union_GatewaySignalRConnectionId", ref sortedDtLog, ref currColumnInd);
            SetColumnInndex("Union_GatewayName", ref sortedDtLog, ref currColumnInd);
            SetColumnInndex("Union_GatewayAliasName", ref sortedDtLog, ref currColumnInd);



            SetColumnInndex("SignalR_Request_GatewayName", ref sortedDtLog, ref currColumnInd);
            SetColumnInndex("SignalR_Request_WebMethodName", ref sortedDtLog, ref currColumnInd);
            SetColumnInndex("SignalR_Request_GatewayMethodName", ref sortedDtLog, ref currColumnInd);
            SetColumnInndex("SignalR_Request_RequestID", ref sortedDtLog, ref currColumnInd);




            // IDs start at 1 and follow the sorted order.
            int runningLogEventID = 1;
            foreach (DataRow dataRow in sortedDtLog.Rows)
            {
                dataRow["LogEventID"] = runningLogEventID;
                runningLogEventID++;

                //-------- formatted timestamps
                DateTime tm;
                // Checks use dtTemp, whose columns match sortedDtLog for these names because both
                // received the same additions. Output uses four fractional digits, so a parsed
                // .1234567 is shown as .1234, cut off rather than rounded.
                if (dtTemp.Columns.Contains("TimeStamp"))
                {
                    tm = clsHelperMngStat_Convert.ChkNullDate(dataRow["TimeStamp"]);
                    dataRow["TimeStampStr"] = tm.ToString("dd/MM/yyyy HH:mm:ss.ffff");
                }
                if (dtTemp.Columns.Contains("UTCTimeStamp"))
                { 
                    tm = clsHelperMngStat_Convert.ChkNullDate(dataRow["UTCTimeStamp"]);
                    dataRow["UTCTimeStampStr"] = tm.ToString("dd/MM/yyyy HH:mm:ss.ffff");
                }
                if(dtTemp.Columns.Contains("ServerTimeStamp"))
                {
                    tm = clsHelperMngStat_Convert.ChkNullDate(dataRow["ServerTimeStamp"]);
                    dataRow["ServerTimeStampStr"] = tm.ToString("dd/MM/yyyy HH:mm:ss.ffff");
                }
                if (dtTemp.Columns.Contains("UnionTimeStamp"))
                {
                    tm = clsHelperMngStat_Convert.ChkNullDate(dataRow["UnionTimeStamp"]);
                    dataRow["UnionTimeStampStr"] = tm.ToString("dd/MM/yyyy HH:mm:ss.ffff");
                }
                
               
            }

            // Results are published before the optional save, so they are set even if saving then
            // fails.
            OutDtLog = sortedDtLog;
            DsData = new DataSet();
            DsData.Tables.Add(OutDtLog);
            OutCurrColumnIndex = currColumnInd;

            //===========================5 - Save
            if (prmIsSaveToDBDuringTheProccess)
            {
                SaveToDB(prmConnStr, prmTableName, prmDeleteBeforeSave);
            }
        }

        /// <summary>
        /// Fills the Union gateway columns by connection id and does nothing unless
        /// SignalR_Request_GatewayConnectionId exists. The first pass records, for each non-blank
        /// id, the name and alias from the first row in sorted order where that id appears. It uses
        /// empty strings when the GatewayName or GatewayAliasName column is absent.
        /// </summary>
        private static void resolveGatewayNames(DataTable sortedDtLog)
        {
            Dictionary<string, clsVelvonoGatewayName> gatewayNamesByGatewayConnectionId = new Dictionary<string, clsVelvonoGatewayName>();
            if (sortedDtLog.Columns.Contains("SignalR_Request_GatewayConnectionId"))
            {
                foreach (DataRow dataRow in sortedDtLog.Rows)
                {
                    string SignalR_Request_GatewayConnectionId = clsHelperMngStat_Convert.ChkNullStr(dataRow["SignalR_Request_GatewayConnectionId"]);
                    if (!String.IsNullOrWhiteSpace(SignalR_Request_GatewayConnectionId) && !gatewayNamesByGatewayConnectionId.ContainsKey(SignalR_Request_GatewayConnectionId))
                    {
                        clsVelvonoGatewayName clsVelvonoGatewayName = new clsVelvonoGatewayName()
                        {
                            GatewaySignalRConnectionId = SignalR_Request_GatewayConnectionId,
                            GatewayName = sortedDtLog.Columns.Contains("GatewayName") ? clsHelperMngStat_Convert.ChkNullStr(dataRow["GatewayName"]) : string.Empty,
                            GatewayAliasName = sortedDtLog.Columns.Contains("GatewayAliasName") ? clsHelperMngStat_Convert.ChkNullStr(dataRow["GatewayAliasName"]) : string.Empty
                        };
                        gatewayNamesByGatewayConnectionId.Add(clsVelvonoGatewayName.GatewaySignalRConnectionId, clsVelvonoGatewayName);
                    }
                }


                // Each row is matched in order of preference. First comes its own gateway id,
                // trimmed. Next comes its SignalR_Request_CurrentConnectionId, when that column
                // exists. Last comes the first recorded id found as a substring of InfoMessage.
                // For example, a row whose current connection id equals a gateway id seen earlier
                // takes that gateway's name; rows with no match keep empty Union columns.
                foreach (DataRow dataRow in sortedDtLog.Rows)
                {
                    clsVelvonoGatewayName outClsVelvonoGatewayName;
                    string SignalR_Request_GatewayConnectionId = clsHelperMngStat_Convert.ChkNullStr(dataRow["SignalR_Request_GatewayConnectionId"]).Trim();

                    if (gatewayNamesByGatewayConnectionId.TryGetValue(SignalR_Request_GatewayConnectionId, out outClsVelvonoGatewayName))
                    {
                        dataRow["Union_GatewaySignalRConnectionId"] = outClsVelvonoGatewayName.GatewaySignalRConnectionId;
                        dataRow["Union_GatewayName"] = outClsVelvonoGatewayName.GatewayName;
                        dataRow["Union_GatewayAliasName"] = outClsVelvonoGatewayName.GatewayAliasName;
                    }
                    else if (sortedDtLog.Columns.Contains("SignalR_Request_CurrentConnectionId") && gatewayNamesByGatewayConnectionId.TryGetValue(clsHelperMngStat_Convert.ChkNullStr(dataRow["SignalR_Request_CurrentConnectionId"]).Trim(), out outClsVelvonoGatewayName))
                    {
                        dataRow["Union_GatewaySignalRConnectionId"] = outClsVelvonoGatewayName.GatewaySignalRConnectionId;
                        dataRow["Union_GatewayName"] = outClsVelvonoGatewayName.GatewayName;
                        dataRow["Union_GatewayAliasName"] = outClsVelvonoGatewayName.GatewayAliasName;
                    }
                    else if (sortedDtLog.Columns.Contains("InfoMessage"))
                    {
                        foreach (clsVelvonoGatewayName OneClsVelvonoGatewayName in gatewayNamesByGatewayConnectionId.Values)
                        {
                            string InfoMessage = clsHelperMngStat_Convert.ChkNullStr(dataRow["InfoMessage"]);
                            if (InfoMessage.IndexOf(OneClsVelvonoGatewayName.GatewaySignalRConnectionId) > -1)
                            {
                                dataRow["Union_GatewaySignalRConnectionId"] = OneClsVelvonoGatewayName.GatewaySignalRConnectionId;
                                dataRow["Union_GatewayName"] = OneClsVelvonoGatewayName.GatewayName;
                                dataRow["Union_GatewayAliasName"] = OneClsVelvonoGatewayName.GatewayAliasName;
                                break;
                            }
                        }
                    }


                }
            }
            
        }

        /// <summary>
        /// Requires RuntimeMode and both gap/latency columns, then adds UnionTimeStamp and
        /// UnionTimeStampStr to the source and to the already-cloned target so the copied
        /// ItemArrays keep the same column positions.
        /// </summary>
        private static OrderedEnumerableRowCollection<DataRow> calcOrderByUnionTimeStamp(DataTable dtTemp, DataTable sortedDtLog, OrderedEnumerableRowCollection<DataRow> orderedRows)
        {
            //-- dtTemp must contain RuntimeMode
            if (!dtTemp.Columns.Contains("RuntimeMode"))
            {
                throw new Exception("Cannot order by UnionTimeStamp becuase the logs files does not contain RuntimeMode field.");
            }
            //-- dtTemp must contain ServerGatewayTimeGapInMs
            if (!dtTemp.Columns.Contains("ServerGatewayTimeGapInMs"))
            {
                throw new Exception("Cannot order by UnionTimeStamp becuase the logs files does not contain ServerGatewayTimeGapInMs field.");
            }
            //-- dtTemp must contain ServerGatewayNetworkLatencyInMs
            if (!dtTemp.Columns.Contains("ServerGatewayNetworkLatencyInMs"))
            {
                throw new Exception("Cannot order by UnionTimeStamp becuase the logs files does not contain ServerGatewayNetworkLatencyInMs field.");
            }
            //------------------------------------------------ORDER BY UnionTimeStamp START
            dtTemp.Columns.Add("UnionTimeStamp", typeof(DateTime));
            dtTemp.Columns.Add("UnionTimeStampStr", typeof(string));

            sortedDtLog.Columns.Add("UnionTimeStamp", typeof(DateTime));
            sortedDtLog.Columns.Add("UnionTimeStampStr", typeof(string));

            double serverGatewayTimeGapInMs = 0;
            double serverGatewayNetworkLatencyInMs = 0;
            foreach (DataRow dataRow in dtTemp.Rows)
            {
                double readServerGatewayTimeGapInMs = clsHelperMngStat_Convert.ChkNullNum(dataRow["ServerGatewayTimeGapInMs"]);
                double readServerGatewayNetworkLatencyInMs = clsHelperMngStat_Convert.ChkNullNum(dataRow["ServerGatewayNetworkLatencyInMs"]);
                if (readServerGatewayTimeGapInMs > 0 && readServerGatewayNetworkLatencyInMs > 0) //in websites that are not Velvono websites - ServerGatewayTimeGapInMs is 0 and ServerGatewayNetworkLatencyInMs is 0
                {
                    serverGatewayTimeGapInMs = readServerGatewayTimeGapInMs;
                    serverGatewayNetworkLatencyInMs = readServerGatewayNetworkLatencyInMs;
                }
                string partName = clsHelperMngStat_Convert.ChkNullStr(dataRow["RuntimeMode"]);
                // Every RuntimeMode value, including unknown ones, takes UnionTimeStamp from the
                // row's TimeStamp, so that column must exist; the Gateway branch passes the value
                // through ChkNullDate first.
                switch (partName)
                {
                    case "Web":
                        dataRow["UnionTimeStamp"] = dataRow["TimeStamp"];
                        break;
                    case "Gateway":
                        DateTime TimeStamp = clsHelperMngStat_Convert.ChkNullDate(dataRow["TimeStamp"]);
                        dataRow["UnionTimeStamp"] = TimeStamp;
                        break;
                    case "TouchController":
                        // UTCTimeStamp = TimeStamp
                        dataRow["UnionTimeStamp"] = dataRow["TimeStamp"];
                        break;
                    default:
                        dataRow["UnionTimeStamp"] = dataRow["TimeStamp"];
                        break;
                }
            }
            // The returned ordering is lazy and runs when LoadFiles copies the rows.
            orderedRows = dtTemp.AsEnumerable().OrderBy(e => clsHelperMngStat_Convert.ChkNullDate(e["UnionTimeStamp"]));
            return orderedRows;
        }

        /// <summary>
        /// Moves the named column to ordinal refCurrColumnInd, shifting the columns after it one
        /// place right, and advances the counter; an absent name leaves both unchanged.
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
        /// Can also be called on its own after LoadFiles; it throws unless DsData has a first table
        /// with rows. When prmDeleteBeforeSave is set, the target table is truncated before the
        /// DataSet is passed to UpdateMultipleDataTables, both inside one helper scope that is
        /// disposed afterwards.
        /// </summary>
        public void SaveToDB(string prmConnStr, string prmTableName, bool prmDeleteBeforeSave)
        {
            if (clsHelperMngStat_AdoDataSet.CheckConn(prmConnStr) == false)
            {
                throw new Exception("Connection String Failed");
            }
            if (DsData == null || DsData.Tables.Count == 0 || DsData.Tables[0].Rows.Count == 0)
            {
                throw new Exception("No data to dave");
            }
            //- Save temp results to log table
            try
            {
                using (clsHelperMngIns_AdoDataSet uHelperAdo = new clsHelperMngIns_AdoDataSet(prmConnStr))
                {
                    if (prmDeleteBeforeSave)
                    {
                        uHelperAdo.TruncateTable(prmTableName);
                    }
                    uHelperAdo.UpdateMultipleDataTables(DsData);
                }
            }
            catch (Exception ex)
            {
                // The bare throw passes the helper's exception on with its original stack trace.
                throw;
            }
        }

    }
}
