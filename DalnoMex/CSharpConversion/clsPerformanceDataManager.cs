/*
 * Merges the timing pieces reported for a command across several WriteData calls into one
 * PerformanceData entry per menu id. Once the fields that command's category needs are present, it
 * appends a CSV row. Entries stay in _requests until they are written, and _commandsMenuIdList
 * maps a secondary command id to a menu id so that later calls carrying only that id reach the
 * same entry. The constructor recreates both log files with their headers, and every file write
 * happens under one lock object. WriteSystemLoadingAction logs start/end pairs to the second file,
 * independently of the entries.
 */
using System;
using System.Collections.Generic;
using Microsoft.VisualBasic.FileIO;
using System.IO;
using System.Text;

namespace DalnoMex
{
    public class clsPerformanceDataManager
    {
        private const string COMMA = ",";
        /// <summary>
        /// The constructor writes the headers to these paths, so assigning a new path afterwards
        /// sends rows to a file with no header line.
        /// </summary>
        public string PerformanceLoggerFileName = modConsts.LogsFolder + "PerformanceActivityLog.csv";
        public string PerformanceMainScreenFileName = modConsts.LogsFolder + "SystemLoadingPerformanceActivityLog.csv";
        /// <summary>
        /// Decides which field set completes an entry in IsAllDataCommandArrived. The constructor
        /// sets it to true.
        /// </summary>
        private readonly bool _isCacheActive;
        private readonly Dictionary<string, PerformanceData> _requests;
        private readonly object _syncLockWritterObject = new object();
        /// <summary>
        /// Maps a command id to the menu id it was first reported with. It is created on the first
        /// WriteData call and entries are only ever added.
        /// </summary>
        private Dictionary<string, string> _commandsMenuIdList;
        private List<string> _commandsUIIndependant;
        private List<string> _commandsConditionIndependent;
        private List<string> _commandsXMLDependent;

        public clsPerformanceDataManager()
        {
            _isCacheActive = true;
            _requests = new Dictionary<string, PerformanceData>();

            WritePerformanceFileHeader();
            WriteMainScreenPerformanceFileHeader();
        }


        /// <summary>
        /// Menu ids that are complete with the size and both controller times, without the UI
        /// timestamps. The list is built on first access.
        /// </summary>
        protected List<string> CommandsUIIndependant
        {
            get
            {
                if (_commandsUIIndependant == null)
                {
                    _commandsUIIndependant = new List<string>(new[] { "4", "144", "105", "11", "2", "92", "101", "102",
                                                                     "106", "107", "104", "103", "108", "110", "111", "112", "113", "114", "115", "134", "135", "13", "94", "74", "166","249",
                                                                     "128","222","239","98","29","146","224","150","208","207","206","74","93"
                                                                   });
                }
                return _commandsUIIndependant;
            }
        }

        /// <summary>
        /// Menu ids that are written on their first report, with no total time computed.
        /// </summary>
        protected List<string> CommandsConditionIndependent
        {
            get
            {
                if (_commandsConditionIndependent == null)
                {
                    _commandsConditionIndependent = new List<string>(new[] {
                                                                    "0", "1"
                                                                   });
                }
                return _commandsConditionIndependent;
            }
        }

        /// <summary>
        /// Menu ids that are complete once the UI received, start-process and UI delivered times
        /// all exist.
        /// </summary>
        protected List<string> CommandsXMLDependent
        {
            get
            {
                if (_commandsXMLDependent == null)
                {
                    _commandsXMLDependent = new List<string>(new[] {
                                                                    "45", "46", "63"
                                                                   });
                }
                return _commandsXMLDependent;
            }
        }

        /// <summary>
        /// Each call supplies whichever fields are known at that point, and null means not
        /// supplied. The key is MenuId when given. With only CommandMenuId, the key is the menu id
        /// mapped to it, or the id itself if none is mapped. With both null, the key is null and
        /// the dictionary lookup below throws ArgumentNullException.
        /// </summary>
        public void WriteData(string MenuId = null, string CommandSizeInByte = null, string ReceivedRequestFromUITime = null,
                                string RequestStartProcessTime = null, string TimeRequestSentToController = null,
                                string TimeResponseReceivedFromController = null, string RequestDeliveredToUITime = null, string CommandMenuId = null, int RelatedObjectsCount = 0)
        {
            _commandsMenuIdList = _commandsMenuIdList == null ? new Dictionary<string, string>() : _commandsMenuIdList;
            string currentCommandKey = null;

            if (MenuId != null && CommandMenuId != null)
            {
                // A CommandMenuId of -1 is never mapped, and an id that is already mapped keeps
                // its first menu id.
                if (CommandMenuId != "-1")
                {
                    if (!_commandsMenuIdList.ContainsKey(CommandMenuId))
                    {
                        _commandsMenuIdList.Add(CommandMenuId, MenuId);
                    }
                }
                currentCommandKey = MenuId;
            }
            else if (MenuId == null && CommandMenuId != null)
            {
                currentCommandKey = _commandsMenuIdList.ContainsKey(CommandMenuId) ? _commandsMenuIdList[CommandMenuId] : CommandMenuId;
            }
            else if (MenuId != null && CommandMenuId == null)
            {
                currentCommandKey = MenuId;
            }

            PerformanceData currentEntry = null;
            if (_requests.ContainsKey(currentCommandKey))
            {
                currentEntry = _requests[currentCommandKey];

                //Write the given command to log file
                if (!string.IsNullOrEmpty(currentEntry.RequestStartProcessTime) && RequestStartProcessTime != null)
                {
                    // A second start time for a key whose entry already has one begins a new
                    // round. The pending entry is written as it stands, even if incomplete, and
                    // its fields are emptied for reuse.
                    WriteDataToLogFile(currentEntry);
                    ClearData(currentEntry);
                    currentEntry.MenuId = currentCommandKey;
                    // WriteDataToLogFile removed the key by MenuId, so the cleared entry has to be
                    // put back under the same key.
                    _requests[currentCommandKey] = currentEntry;
                }

                // Each field is filled only while it is empty. The first non-null value reported
                // wins, and later repeats are ignored until the entry is cleared.
                currentEntry.RequestStartProcessTime = (string.IsNullOrEmpty(currentEntry.RequestStartProcessTime) && RequestStartProcessTime != null) ? RequestStartProcessTime : currentEntry.RequestStartProcessTime;
                currentEntry.CommandSizeInByte = (string.IsNullOrEmpty(currentEntry.CommandSizeInByte) && CommandSizeInByte != null) ? CommandSizeInByte : currentEntry.CommandSizeInByte;
                currentEntry.ReceivedRequestFromUITime = (string.IsNullOrEmpty(currentEntry.ReceivedRequestFromUITime) && ReceivedRequestFromUITime != null) ? ReceivedRequestFromUITime : currentEntry.ReceivedRequestFromUITime;
                currentEntry.TimeRequestSentToController = (string.IsNullOrEmpty(currentEntry.TimeRequestSentToController) && TimeRequestSentToController != null) ? TimeRequestSentToController : currentEntry.TimeRequestSentToController;
                currentEntry.TimeResponseReceivedFromController = (string.IsNullOrEmpty(currentEntry.TimeResponseReceivedFromController) && TimeResponseReceivedFromController != null) ? TimeResponseReceivedFromController : currentEntry.TimeResponseReceivedFromController;
                currentEntry.RequestDeliveredToUITime = (string.IsNullOrEmpty(currentEntry.RequestDeliveredToUITime) && RequestDeliveredToUITime != null) ? RequestDeliveredToUITime : currentEntry.RequestDeliveredToUITime;
                // The count is taken only while it is still 0, so a later non-zero count does not
                // replace an earlier one.
                currentEntry.RelatedObjectsCount = (currentEntry.RelatedObjectsCount == 0) ? RelatedObjectsCount : currentEntry.RelatedObjectsCount;
            }
            else
            {
                currentEntry = new PerformanceData();

                // When MenuId is given it is also the key, so an entry's MenuId always matches its
                // dictionary key.
                currentEntry.MenuId = (MenuId != null) ? MenuId : currentCommandKey;
                // Missing fields start as empty strings, which is the not-yet-reported marker that
                // the merge and completion checks test for.
                currentEntry.RequestStartProcessTime = (RequestStartProcessTime != null) ? RequestStartProcessTime : string.Empty;
                currentEntry.CommandSizeInByte = (CommandSizeInByte != null) ? CommandSizeInByte : string.Empty;
                currentEntry.ReceivedRequestFromUITime = (ReceivedRequestFromUITime != null) ? ReceivedRequestFromUITime : string.Empty;
                currentEntry.TimeRequestSentToController = (TimeRequestSentToController != null) ? TimeRequestSentToController : string.Empty;
                currentEntry.TimeResponseReceivedFromController = (TimeResponseReceivedFromController != null) ? TimeResponseReceivedFromController : string.Empty;
                currentEntry.RequestDeliveredToUITime = (RequestDeliveredToUITime != null) ? RequestDeliveredToUITime : string.Empty;
                currentEntry.RelatedObjectsCount = (currentEntry.RelatedObjectsCount == 0) ? RelatedObjectsCount : currentEntry.RelatedObjectsCount;

                _requests.Add(currentCommandKey, currentEntry);
            }


            // Writing also removes the entry, so the next report for this key starts a fresh one.
            // Example for menu id 45: the first call gives the UI received time, the second the
            // start-process time, and the third the delivered time. Only after the third call does
            // the check pass and the row get written.
            if (IsAllDataCommandArrived(currentEntry))
            {
                WriteDataToLogFile(currentEntry);
            }
        }

        /// <summary>
        /// Empties the entry in place, including MenuId, which the caller restores afterwards.
        /// </summary>
        private void ClearData(PerformanceData Data)
        {
            Data.MenuId = string.Empty;
            Data.RequestStartProcessTime = string.Empty;
            Data.CommandSizeInByte = string.Empty;
            Data.ReceivedRequestFromUITime = string.Empty;
            Data.TimeRequestSentToController = string.Empty;
            Data.TimeResponseReceivedFromController = string.Empty;
            Data.RequestDeliveredToUITime = string.Empty;
            Data.RelatedObjectsCount = 0;
        }



        /// <summary>
        /// Appends one row of name, start, end and the TimeSpan between them. The hh format is the
        /// 12-hour clock with no AM/PM, so 13:05:02.250 is written as 01:05:02.250. A 1.5-second
        /// span is written as 00:00:01.5000000, and the span is negative if the end precedes the
        /// start.
        /// </summary>
        public void WriteSystemLoadingAction(string ActionName, DateTime ActionStartTime, DateTime ActionEndTime)
        {
            lock (_syncLockWritterObject)
            {
                var actionLoadingRecord = ActionName + COMMA +
                                          ActionStartTime.ToString("hh:mm:ss.fff") + COMMA +
                                          ActionEndTime.ToString("hh:mm:ss.fff") + COMMA +
                                          ActionEndTime.Subtract(ActionStartTime).ToString();

                FileSystem.WriteAllText(PerformanceMainScreenFileName, actionLoadingRecord + Environment.NewLine, append: true, encoding: Encoding.Default);
            }
        }


        private void WritePerformanceFileHeader()
        {
            lock (_syncLockWritterObject)
            {
                var header = "Date, " +
                             "MenuID, " +
                             "CommandSizeInByte, " +
                             "TimeReceivedFromUI, " +
                             "RequestStartProcessTime, " +
                             "TimeRequestSentToTheController, " +
                             "TimeResponseReceivedFromController, " +
                             "TimeRequestDeliveredToUI, " +
                             "RelatedObjectsCount, " +
                             "Total Time";

                // Deleting first and then appending leaves a file that holds only the header, so
                // each new manager starts a fresh log.
                if (File.Exists(PerformanceLoggerFileName))
                {
                    File.Delete(PerformanceLoggerFileName);
                }

                FileSystem.WriteAllText(PerformanceLoggerFileName, header + Environment.NewLine, append: true, encoding: Encoding.Default);
            }
        }

        private void WriteMainScreenPerformanceFileHeader()
        {
            lock (_syncLockWritterObject)
            {
                var header = "Action Name, " +
                             "Action Start Time, " +
                             "Action End Time, " +
                             "Total Time";

                if (File.Exists(PerformanceMainScreenFileName))
                {
                    File.Delete(PerformanceMainScreenFileName);
                }

                FileSystem.WriteAllText(PerformanceMainScreenFileName, header + Environment.NewLine, append: true, encoding: Encoding.Default);
            }
        }

        /// <summary>
        /// The checks run in order, and the first that succeeds completes the entry. Ids 0 and 1
        /// complete at once. UI-independent ids complete once the size and both controller times
        /// exist. XML-dependent ids complete once the three UI-side times exist. A listed id whose
        /// fields are still missing falls through to the general rule below.
        /// </summary>
        private bool IsAllDataCommandArrived(PerformanceData Data)
        {
            if (CommandsConditionIndependent.Contains(Data.MenuId))
            {
                return true;
            }
            else
            {
                if (CommandsUIIndependant.Contains(Data.MenuId))
                {
                    if (!string.IsNullOrEmpty(Data.CommandSizeInByte) && !string.IsNullOrEmpty(Data.TimeRequestSentToController)
                                && !string.IsNullOrEmpty(Data.TimeResponseReceivedFromController))
                    {
                        return true;
                    }
                }
            }

            if (CommandsXMLDependent.Contains(Data.MenuId))
            {
                if (!string.IsNullOrEmpty(Data.ReceivedRequestFromUITime) && !string.IsNullOrEmpty(Data.RequestDeliveredToUITime) && !string.IsNullOrEmpty(Data.RequestStartProcessTime))
                {
                    return true;
                }
            }

            // With the cache active, any menu id completes on the three UI-side times. Otherwise
            // all six text fields must be present.
            if (_isCacheActive)
            {
                if (!string.IsNullOrEmpty(Data.ReceivedRequestFromUITime) && !string.IsNullOrEmpty(Data.RequestDeliveredToUITime) && !string.IsNullOrEmpty(Data.RequestStartProcessTime))
                {
                    return true;
                }
            }
            else
            {
                if (!string.IsNullOrEmpty(Data.CommandSizeInByte) && !string.IsNullOrEmpty(Data.ReceivedRequestFromUITime) && !string.IsNullOrEmpty(Data.TimeRequestSentToController)
                    && !string.IsNullOrEmpty(Data.TimeResponseReceivedFromController) && !string.IsNullOrEmpty(Data.RequestDeliveredToUITime) && !string.IsNullOrEmpty(Data.RequestStartProcessTime))
                {
                    return true;
                }
            }
            return false;
        }

        private void WriteDataToLogFile(PerformanceData Data)
        {
            lock (_syncLockWritterObject)
            {
                try
                {
                    string total = null;
                    // The total prefers the span from UI received to UI delivered, and falls back
                    // to the span from controller sent to controller received. If neither pair is
                    // complete, or the id is 0 or 1, the column stays empty. For example, received
                    // 10:00:00.100 and delivered 10:00:01.350 give 00:00:01.2500000.
                    if (!CommandsConditionIndependent.Contains(Data.MenuId))
                    {
                        if (!string.IsNullOrEmpty(Data.ReceivedRequestFromUITime) && !string.IsNullOrEmpty(Data.RequestDeliveredToUITime))
                        {
                            total = DateTime.Parse(Data.RequestDeliveredToUITime).Subtract(DateTime.Parse(Data.ReceivedRequestFromUITime)).ToString();
                        }
                        else if (!string.IsNullOrEmpty(Data.TimeRequestSentToController) && !string.IsNullOrEmpty(Data.TimeResponseReceivedFromController))
                        {
                            total = DateTime.Parse(Data.TimeResponseReceivedFromController).Subtract(DateTime.Parse(Data.TimeRequestSentToController)).ToString();
                        }
                    }

                    // The columns follow the order of the header written in
                    // WritePerformanceFileHeader. The date column is today's date in the current
                    // culture's short format.
                    var logColumns = DateTime.Today.ToShortDateString() + COMMA +
                                     Data.MenuId + COMMA +
                                     Data.CommandSizeInByte + COMMA +
                                     Data.ReceivedRequestFromUITime + COMMA +
                                     Data.RequestStartProcessTime + COMMA +
                                     Data.TimeRequestSentToController + COMMA +
                                     Data.TimeResponseReceivedFromController + COMMA +
                                     Data.RequestDeliveredToUITime + COMMA +
                                     Data.RelatedObjectsCount.ToString() + COMMA +
                                     total;

                    FileSystem.WriteAllText(PerformanceLoggerFileName, logColumns + Environment.NewLine, append: true, encoding: Encoding.Default);
                    // Removing by MenuId works because an entry's MenuId always equals its key in
                    // _requests.
                    _requests.Remove(Data.MenuId);
                }
                catch (Exception ex)
                {
                    // A parse or file error is logged and swallowed. The row is not written and
                    // the entry stays in _requests, so it can still be written by a later call.
                    Utilities.WriteErrorToFile("clsPerformanceDataManager", "WriteDataToLogFile", ex.Message);
                }
            }
        }

    }
} 
