/*
 * Collects log messages into per-writer queues and writes them out on a timer, either as delimited
 * text lines in size-limited files or as rows in a database table. The abstract manager builds
 * each message with a wall-clock stamp and a high-resolution counter stamp, counts messages per
 * type, and queues them under a log name through AddToLog. Init must run first: it reads the
 * counter frequency, calls DefineComponent and then starts the timer. Every timer tick or Flush
 * call runs each writer's Write under one lock. A writer swaps out its queue under msgQueueSync
 * and drains the swapped copy, so producers keep enqueuing while a batch is written.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.Entity.Validation;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Management;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.Serialization.Json;
using System.Text;
using System.Threading;
using System.Timers;
using LorviNor.Helpers.Data;
using LorviNor.Helpers.Reflactions;

namespace LorviNor.Helpers.Logger
{
    public abstract class clsHelperMngBase_Log
    {
        /// <summary>
        /// Seven fraction digits give tick (100 ns) resolution. The same pattern formats the stamp
        /// fields and is the ShortDatePattern the database writer uses to parse them back.
        /// </summary>
        public static string TimeStampFormat = "dd/MM/yyyy HH:mm:ss.fffffff";

        /// <summary>
        /// Nothing in this class assigns this field; while it is null, the getter builds a new
        /// provider on every call instead of storing one.
        /// </summary>
        public static DateTimeFormatInfo _dateTimeFormatProvider;

        public static DateTimeFormatInfo DateTimeFormatProvider
        {
            get
            {
                if (_dateTimeFormatProvider == null)
                {
                    DateTimeFormatInfo dtfi = new DateTimeFormatInfo();
                    dtfi.ShortDatePattern = TimeStampFormat;
                    return dtfi;
                }
                else
                    return _dateTimeFormatProvider;
            }
        }

        protected string _CurrProcessName;
        protected int _LogTimerIntervalInSec;
        /// <summary>
        /// Maps a log name to its writer; AddToLog and executeLogWriters both read it, and this
        /// class never assigns it, so it must be set before the first AddToLog or timer tick.
        /// </summary>
        protected ConcurrentDictionary<string, clsHelperBase_LogWriter> _LogWriters;
        /// <summary>
        /// Holds one count per message type; CreateLogMessage increments it for every message it
        /// builds, whether or not the message is later queued.
        /// </summary>
        protected ConcurrentDictionary<eMessageType, int> _MessageTypeCounter = new ConcurrentDictionary<eMessageType, int>();

        /// <summary>
        /// These stamp fields are written only by setTimeStamp, under timeStampSync, so a message's
        /// four stamp fields always come from the same instant.
        /// </summary>
        protected DateTime _lastDtTimeStamp;
        private long _hfFreq;
        private object timeStampSync = new object();
        private long _lastHfTimeStamp = 0;
        /// <summary>
        /// Incremented on each stamp and not read anywhere in this class.
        /// </summary>
        private int _lastLogEventID = 0;
        private System.Timers.Timer _logFilesTimer;
        /// <summary>
        /// Guards against re-entry. The lock in executeLogWriters is reentrant, so a Write that
        /// triggers Flush on the same thread would otherwise start a nested pass.
        /// </summary>
        private bool _inProccess = false;
        private readonly object _writersSync = new object();
        /// <summary>
        /// Kernel32 counter calls. The counter value divided by the frequency from
        /// QueryPerformanceFrequency gives seconds.
        /// </summary>
        [DllImport("Kernel32.dll")]
        private static extern bool QueryPerformanceCounter(out long lpPerformanceCount);

        [DllImport("Kernel32.dll")]
        private static extern bool QueryPerformanceFrequency(out long lpFrequency);

        protected abstract void DefineComponent();

        public abstract string AddExceptionMessageToLog(Exception prmException, string prmMetaData);

        /// <summary>
        /// Runs a WMI query for Win32_Processor and builds "id - vendor - name" for each processor,
        /// joined by " ~~ ". For two processors the result is "a - b - c ~~ d - e - f". A null
        /// property becomes an empty segment, and a machine with no results gives an empty string.
        /// </summary>
        public static string CpuInformation
        {
            get
            {
                string result = string.Empty;
                using (ManagementObjectSearcher myProcessorObject = new ManagementObjectSearcher("select * from Win32_Processor"))
                using (ManagementObjectCollection processors = myProcessorObject.Get())
                {
                    foreach (ManagementObject obj in processors)
                    {
                        // ManagementObject holds unmanaged resources, so each one is disposed
                        // after its three properties are read.
                        using (obj)
                        {
                            object id = obj["ProcessorID"];
                            object vendor = obj["Manufacturer"];
                            object name = obj["Name"];
                            result += (string.IsNullOrEmpty(result) ? "" : " ~~ ") + (id == null ? string.Empty : id.ToString().Trim()) + " - " + (vendor == null ? string.Empty : vendor.ToString().Trim()) + " - " + (name == null ? string.Empty : name.ToString().Trim());
                        }
                    }
                }

                return result;
            }
        }

        public static string ProcessIs64BitStr
        {
            get
            {
                Process _CurrentProcessHandle = Process.GetCurrentProcess();

                return String.Format("{0} run as {1}", _CurrentProcessHandle.ProcessName, (clsHelper_Reflection.IsWin64(_CurrentProcessHandle) ? "64-bit" : "32-bit "));
            }
        }

        /// <summary>
        /// Converts bytes to decimal megabytes (1,000,000 bytes) with two decimals. A
        /// 52,428,800-byte working set gives "52.43MBytes". On failure it returns the error text
        /// instead of throwing, so the combined report can still be built.
        /// </summary>
        protected static string _PhysicalMemoryMsgStr
        {
            get
            {
                string memStr;

                try
                {
                    Process.GetCurrentProcess().Refresh();

                    memStr = string.Format("{0:N2}MBytes", (Process.GetCurrentProcess().WorkingSet64 / 1000000.0));
                }
                catch (Exception ex)
                {
                    memStr = string.Format("error on get '{0}', exception: '{1}'", "_PhysicalMemoryMsgStr", ex.ToString());
                }

                return memStr;
            }
        }

        protected static string _MaxPhysicalMemoryMsgStr
        {
            get
            {
                string memStr;

                try
                {
                    Process.GetCurrentProcess().Refresh();

                    memStr = string.Format("{0:N2}MBytes", (Process.GetCurrentProcess().PeakWorkingSet64 / 1000000));
                }
                catch (Exception ex)
                {
                    memStr = string.Format("error on get '{0}', exception: '{1}'", "_MaxPhysicalMemoryMsgStr", ex.ToString());
                }

                return memStr;
            }
        }

        protected static string _VirtualMemoryMsgStr
        {
            get
            {
                string memStr;

                try
                {
                    Process.GetCurrentProcess().Refresh();

                    memStr = string.Format("{0:N2}MBytes", (Process.GetCurrentProcess().VirtualMemorySize64 / 1000000));
                }
                catch (Exception ex)
                {
                    memStr = string.Format("error on get '{0}', exception: '{1}'", "_VirtualMemoryMsgStr", ex.ToString());
                }

                return memStr;
            }
        }

        protected static string _MaxVirtualMemoryMsgStr
        {
            get
            {
                string memStr;

                try
                {
                    Process.GetCurrentProcess().Refresh();

                    memStr = string.Format("{0:N2}MBytes", (Process.GetCurrentProcess().PeakVirtualMemorySize64 / 1000000));
                }
                catch (Exception ex)
                {
                    memStr = string.Format("error on get '{0}', exception: '{1}'", "_MaxVirtualMemoryMsgStr", ex.ToString());
                }

                return memStr;
            }
        }

        protected static string _PrivateMemoryMsgStr
        {
            get
            {
                string memStr;

                try
                {
                    Process.GetCurrentProcess().Refresh();

                    memStr = string.Format("{0:N2}MBytes", (Process.GetCurrentProcess().PrivateMemorySize64 / 1000000));
                }
                catch (Exception ex)
                {
                    memStr = string.Format("error on get '{0}', exception: '{1}'", "_PrivateMemoryMsgStr", ex.ToString());
                }

                return memStr;
            }
        }

        /// <summary>
        /// Builds six "Label: value" lines, each ending in a newline. Every read runs a new WMI
        /// query and new process reads, so the text reflects the moment of the call.
        /// </summary>
        public static string CpuAndPerformenceMessage
        {
            get
            {
                string prfMsg = "";
                prfMsg += string.Format("CpuInformation: {0}{1}", CpuInformation, Environment.NewLine);
                prfMsg += string.Format("CurrentPhysicalMemoryMsgStr: {0}{1}", _PhysicalMemoryMsgStr, Environment.NewLine);
                prfMsg += string.Format("MaxPhysicalMemoryMsgStr: {0}{1}", _MaxPhysicalMemoryMsgStr, Environment.NewLine);
                prfMsg += string.Format("CurrentVirtualMemoryMsgStr: {0}{1}", _VirtualMemoryMsgStr, Environment.NewLine);
                prfMsg += string.Format("MaxVirtualMemoryMsgStr: {0}{1}", _MaxVirtualMemoryMsgStr, Environment.NewLine);
                prfMsg += string.Format("PrivateMemoryMsgStr: {0}{1}",
                                        _PrivateMemoryMsgStr, Environment.NewLine);

                return prfMsg;
            }
        }

        /// <summary>
        /// Writes an error entry to the windows event log.
        /// </summary>
        /// <param name="prmMsg"></param>
        /// <param name="prmEx"></param>
        /// <returns></returns>
        public static string WriteToEventLog(string prmMsg, Exception prmEx)
        {
            // Holds the message, a newline, the exception text and a newline. If prmEx is null,
            // ToString throws before msg is assigned; the catch swallows it and an empty string is
            // returned.
            string msg = "";
            try
            {
                msg = string.Format("{1}{0}{2}{0}", Environment.NewLine, prmMsg, prmEx.ToString());

                // Any failure writing to the event log, such as a missing source or missing
                // rights, is swallowed; the caller still gets the composed text.
                EventLog.WriteEntry("ELRALIX", msg, EventLogEntryType.Error);
            }
            catch
            {
            }

            return msg;
        }

        /// <summary>
        /// Reads the counter and the wall clock back to back. It is called only inside the
        /// timeStampSync lock in CreateLogMessage, so concurrent messages cannot mix each other's
        /// values.
        /// </summary>
        private void setTimeStamp()
        {
            QueryPerformanceCounter(out _lastHfTimeStamp);
            _lastDtTimeStamp = DateTime.Now;
            _lastLogEventID++;
        }

        private string _timeStampMsgStr
        {
            get { return this._lastDtTimeStamp.ToString(TimeStampFormat); }
        }

        /// <summary>
        /// DateTime.Now has local kind, so ToUniversalTime shifts it by the machine's current
        /// offset before formatting.
        /// </summary>
        private string _utcTimeStampMsgStr
        {
            get { return this._lastDtTimeStamp.ToUniversalTime().ToString(TimeStampFormat); }
        }

        public clsHelperMngBase_Log() { }

        /// <summary>
        /// The order matters. The frequency must be known before any message is stamped.
        /// DefineComponent runs before initTimer, so whatever it sets, such as
        /// _LogTimerIntervalInSec, is in place when the timer is built.
        /// </summary>
        public void Init()
        {
            _CurrProcessName = Process.GetCurrentProcess().ProcessName;

            if (!QueryPerformanceFrequency(out _hfFreq))
            {
                // Thrown before DefineComponent and the timer, so a failed Init leaves no timer
                // running.
                throw new Win32Exception("high-performance counter not supported");
            }

            DefineComponent();

            initTimer();
        }

        /// <summary>
        /// The interval is given in seconds; 5 gives 5000 ms. System.Timers.Timer repeats by
        /// default and raises Elapsed on thread-pool threads, so writes happen off the logging
        /// threads. A value of 0 makes the Interval setter throw.
        /// </summary>
        private void initTimer()
        {
            _logFilesTimer = new System.Timers.Timer();
            var intervalMilliSeconds = 1000 * _LogTimerIntervalInSec;

            _logFilesTimer.Interval = intervalMilliSeconds;
            _logFilesTimer.Elapsed += updateLogFile_Elapsed;
            _logFilesTimer.Start();
        }

        private void updateLogFile_Elapsed(object sender, ElapsedEventArgs e)
        {
            executeLogWriters();
        }

        /// <summary>
        /// Runs the same pass as a tick, but synchronously on the caller's thread. If a tick is in
        /// progress, it waits on the lock and then writes whatever has been queued since.
        /// </summary>
        public void Flush()
        {
            executeLogWriters();
        }

        /// <summary>
        /// The lock lets only one pass run at a time across the timer and Flush. Enumerating a
        /// ConcurrentDictionary does not throw if writers are added during the loop.
        /// </summary>
        private void executeLogWriters()
        {
            lock (_writersSync)
            if (!_inProccess)
            {
                _inProccess = true;
                try
                {
                    if (_LogWriters.Count > 0)
                    {
                        foreach (var writer in _LogWriters)
                        {
                            try
                            {
                                // A writer that throws stops the timer and leaves a debug line.
                                // The remaining writers still run in this pass, and later passes
                                // happen only through Flush.
                                writer.Value.Write();
                            }
                            catch (Exception)
                            {
                                try
                                {
                                    _logFilesTimer.Stop();
                                }
                                catch { }
                                var message = string.Format("Could not write to log. Log Name: {0}.", writer.Key);
                                Debug.WriteLine(message);
                            }
                        }
                    }
                }
                catch (Exception)
                {
                }

                // Reset after the outer catch, so a failing pass does not block the next one.
                _inProccess = false;
            }
        }

        protected string _MachineIDMsgStr
        {
            get { return System.Environment.MachineName; }
        }

        protected string _LoggedinUserMsgStr
        {
            get { return System.Environment.UserName; }
        }

        protected string _MachineIDAndMachineUser
        {
            get { return string.Format("{0}, {1}", _MachineIDMsgStr, _LoggedinUserMsgStr); }
        }

        /// <summary>
        /// GetExecutingAssembly is the assembly that contains this class, not the caller's. A
        /// failure yields an empty string.
        /// </summary>
        protected string _AssemblyName
        {
            get
            {
                string val = "";
                try
                {
                    val = Assembly.GetExecutingAssembly().GetName().FullName;
                }
                catch
                {
                }
                return val;
            }
        }

        /// <summary>
        /// A message for an unknown log name is dropped without notice. Enqueuing under the
        /// writer's msgQueueSync pairs with the swap in Write: MsgQueue is read under the same
        /// lock, so a message always lands in the queue that will be drained next, never in one
        /// already taken.
        /// </summary>
        protected void AddToLog(string prmLogName, clsHelper_LogMessage prmLogMessage)
        {
            if (_LogWriters.ContainsKey(prmLogName))
                lock (_LogWriters[prmLogName].msgQueueSync)
                {
                    _LogWriters[prmLogName].MsgQueue.Enqueue(prmLogMessage);
                }
        }

        private void increaceMessageTypeCounter(eMessageType prmMessageType)
        {
            // The first message of a type stores 1; later ones add 1 atomically.
            _MessageTypeCounter.AddOrUpdate(prmMessageType, 1, (key, count) => count + 1);
        }

        /// <summary>
        /// Returns -1 for a type never counted, which keeps it apart from a count reset to 0.
        /// </summary>
        public int GetMessageTypeCounter(eMessageType prmMessageType)
        {
            int result;
            if (_MessageTypeCounter.TryGetValue(prmMessageType, out result))
            {
                return result;
            }
            else
            {
                return -1;
            }
        }

        /// <summary>
        /// After this call GetMessageTypeCounter returns 0 rather than -1 for the type.
        /// </summary>
        public void ResetMessageTypeCounter(eMessageType prmMessageType)
        {
            if (_MessageTypeCounter.ContainsKey(prmMessageType))
            {
                _MessageTypeCounter[prmMessageType] = 0;
            }
            else
            {
                _MessageTypeCounter.TryAdd(prmMessageType, 0);
            }
        }

        /// <summary>
        /// Fields are keyed by the int value of the field enum. TryAdd keeps the first value for a
        /// key, so callers and overrides that add later cannot overwrite these base fields. The
        /// counter is increased once per call.
        /// </summary>
        protected virtual clsHelper_LogMessage CreateLogMessage(eMessageType prmMessageType)
        {
            var logMessage = new clsHelper_LogMessage();

            lock (timeStampSync)
            {
                setTimeStamp();

                logMessage.Fields.TryAdd((int)eLogFieldTypeElralixFw.UTCTimeStamp, _utcTimeStampMsgStr);
                logMessage.Fields.TryAdd((int)eLogFieldTypeElralixFw.TimeStamp, _timeStampMsgStr);
                logMessage.Fields.TryAdd((int)eLogFieldTypeElralixFw.HfFreq, _hfFreq.ToString());
                logMessage.Fields.TryAdd((int)eLogFieldTypeElralixFw.HfTimeStamp, _lastHfTimeStamp.ToString());
            }

            logMessage.Fields.TryAdd((int)eLogFieldTypeElralixFw.MessageType, prmMessageType.ToString());
            logMessage.Fields.TryAdd((int)eLogFieldTypeElralixFw.ProcessName, _CurrProcessName);
            logMessage.Fields.TryAdd((int)eLogFieldTypeElralixFw.ManagedThreadId, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString());

            increaceMessageTypeCounter(prmMessageType);

            return logMessage;
        }

        protected virtual clsHelper_LogMessage CreateInfoMessage(string prmMsg)
        {
            clsHelper_LogMessage logMessage = CreateLogMessage(eMessageType.Info);

            logMessage.Fields.TryAdd((int)eLogFieldTypeElralixFw.InfoMessage, prmMsg);

            return logMessage;
        }

        /// <summary>
        /// Still typed Info, so performance snapshots raise the Info count.
        /// </summary>
        protected virtual clsHelper_LogMessage CreatePerformanceMessage()
        {
            clsHelper_LogMessage logMessage = CreateLogMessage(eMessageType.Info);

            logMessage.Fields.TryAdd((int)eLogFieldTypeElralixFw.InfoMessage, CpuAndPerformenceMessage);

            return logMessage;
        }

        protected clsHelper_LogMessage CreateOperationMessage()
        {
            clsHelper_LogMessage logMessage = CreateLogMessage(eMessageType.Info);

            logMessage.Fields.TryAdd((int)eLogFieldTypeElralixFw.MachineID, _MachineIDMsgStr);
            logMessage.Fields.TryAdd((int)eLogFieldTypeElralixFw.LoggedinUser, _LoggedinUserMsgStr);

            return logMessage;
        }

        /// <summary>
        /// Returns an Error-typed message. Entity validation details are folded into the metadata,
        /// and the error code goes both into the entry and to the caller, so the caller holds the
        /// code that the entry stores.
        /// </summary>
        protected clsHelper_LogMessage CreateExceptionMessage(Exception prmException, string prmMetaData, out string outErrorCode)
        {
            clsHelper_LogMessage logMessage = CreateLogMessage(eMessageType.Error);


            DbEntityValidationException DbEntityValidationExceptionInstance = prmException as DbEntityValidationException;
            if (DbEntityValidationExceptionInstance != null)
            {
                // Null or blank metadata becomes empty; otherwise a newline separates it from the
                // details. With "Saving order", the stored text is "Saving order", a newline, then
                // one "Entity of type ..." line per entity, each followed by "- Property" lines.
                if (string.IsNullOrWhiteSpace(prmMetaData))
                {
                    prmMetaData = "";
                }
                else
                {
                    prmMetaData += Environment.NewLine;
                }

                StringBuilder sb = new StringBuilder();

                foreach (var eve in DbEntityValidationExceptionInstance.EntityValidationErrors)
                {
                    sb.AppendFormat("Entity of type \"{0}\" in state \"{1}\" has the following validation errors: {2}", eve.Entry.Entity.GetType().Name, eve.Entry.State, Environment.NewLine);

                    foreach (var ve in eve.ValidationErrors)
                    {
                        sb.AppendFormat("- Property: \"{0}\", Error: \"{1}\"{2}", ve.PropertyName, ve.ErrorMessage, Environment.NewLine);
                    }
                }

                prmMetaData += sb.ToString();
            }

            // The code is the local time to the millisecond, joined by hyphens. Two errors in the
            // same millisecond therefore share a code.
            outErrorCode = DateTime.Now.ToString("yyyy-MM-dd-HH-mm-ss-fff");
            logMessage.Fields.TryAdd(((int)eLogFieldTypeElralixFw.ErrorCode), outErrorCode);


            var exceptionInnerLevelMultipler = 0;
            parseExceptionInnerLevelsMessages(prmException, ref logMessage, exceptionInnerLevelMultipler);

            logMessage.Fields.TryAdd(((int)eLogFieldTypeElralixFw.ExceptionAllString), prmException.ToString());
            // For exceptions other than validation errors, prmMetaData is stored as passed,
            // including null.
            logMessage.Fields.TryAdd(((int)eLogFieldTypeElralixFw.ExceptionMetaData), prmMetaData);

            return logMessage;
        }

        private void parseExceptionInnerLevelsMessages(Exception prmException, ref clsHelper_LogMessage refLogMessage, int prmExceptionInnerLevelMultipler)
        {
        }

        /// <summary>
        /// Follows InnerException recursively and returns the innermost exception; an exception
        /// with no inner returns itself.
        /// </summary>
        private Exception getSourceException(Exception prmException)
        {
            if (prmException.InnerException == null)
            {
                return prmException;
            }
            return getSourceException(prmException.InnerException);
        }
    }

    /// <summary>
    /// Writes each batch as text lines appended to one file, and moves on to numbered ".partN"
    /// files once the size limit is passed. Field names come first from the framework field enum,
    /// then from TLogFieldType.
    /// </summary>
    public class clsHelper_LogWriterFile<TLogFieldType> : clsHelperBase_LogWriter
    {
        private string _logFileName;
        private long _maxlogFileSizeInMegaByte;
        private bool _isWriteNumbersInsteadOfFieldsNames;
        private Mutex _logFileMutex;
        private int _megaByte = 1024 * 1024;

        /// <summary>
        /// prmLogFileName is a format string with the current time as {0}, so "{0:yyyyMMdd}" in it
        /// becomes the eight-digit date. getLastFileName then continues from the highest existing
        /// part. The mutex uses the "Global\" namespace and the file name only, so processes, and
        /// directories, that use the same file name share one lock.
        /// </summary>
        public clsHelper_LogWriterFile(string prmLogFileName, long prmMaxlogFileSizeInMegaByte, bool prmIsWriteNumbersInsteadOfFieldsNames)
        {
            _isWriteNumbersInsteadOfFieldsNames = prmIsWriteNumbersInsteadOfFieldsNames;
            _logFileName = prmLogFileName;
            _logFileName = string.Format(_logFileName, DateTime.Now);
            clsHelperMngStat_Path.ResloveFilePath(_logFileName);

            _logFileName = getLastFileName(_logFileName);

            _maxlogFileSizeInMegaByte = prmMaxlogFileSizeInMegaByte;

            _logFileMutex = new Mutex(false, string.Format("Global\\{0}", Path.GetFileName(_logFileName)));
        }

        public override void Write()
        {
            // Each message becomes one line. Fields are sorted by key, and each is written as
            // field delimiter, name, value delimiter, value; the end-line delimiter and a newline
            // close the line.
            StringBuilder logFileContentSb = new StringBuilder();

            ConcurrentQueue<clsHelper_LogMessage> queueTmp;
            lock (msgQueueSync)
            {
                queueTmp = MsgQueue;
                MsgQueue = new ConcurrentQueue<clsHelper_LogMessage>();
            }

            clsHelper_LogMessage cell;

            while (queueTmp.TryDequeue(out cell))
            {
                List<string> CellTmpParts = new List<string>();

                foreach (var item in cell.Fields.OrderBy(e => e.Key))
                {
                    string fieldName = "";
                    // In numeric mode keys are written as numbers. Otherwise a key named in
                    // neither enum falls back to its number, so key 5 with no enum name is written
                    // as "5".
                    if (_isWriteNumbersInsteadOfFieldsNames)
                    {
                        fieldName = item.Key.ToString();
                    }
                    else
                    {
                        fieldName = Enum.GetName(typeof(eLogFieldTypeElralixFw), item.Key);
                        if (string.IsNullOrEmpty(fieldName))
                        {
                            fieldName = Enum.GetName(typeof(TLogFieldType), item.Key);
                        }

                        if (string.IsNullOrEmpty(fieldName))
                        {
                            fieldName = item.Key.ToString();
                        }
                    }
                    logFileContentSb.AppendFormat("{0}{1}{2}{3}", _FieldsDelimiter, fieldName, _ValuesDelimiter, item.Value);
                }

                logFileContentSb.AppendFormat("{0}{1}", _EndLineDelimiter, Environment.NewLine);
            }

            var logFileContentStr = logFileContentSb.ToString();

            // An empty batch writes nothing, skips the rollover check and never takes the mutex.
            if (!string.IsNullOrEmpty(logFileContentStr))
            {
                logFileContentStr += Environment.NewLine;
                // The size is checked before appending, so a file can exceed the limit by up to
                // one batch.
                resolveMaxSizeOfLogFileLog();
                try
                {
                    // WaitOne waits without limit for other processes to finish their append.
                    // AppendAllText creates the file if it is absent and writes with code page
                    // 1255.
                    _logFileMutex.WaitOne();

                    File.AppendAllText(_logFileName, logFileContentStr, Encoding.GetEncoding(1255));
                }
                catch (Exception ex)
                {
                    throw;
                }
                finally
                {
                    _logFileMutex.ReleaseMutex();
                }
            }
        }

        /// <summary>
        /// Follows existing part files to the last one. Given log.txt, it checks log.part1.txt; if
        /// that exists it recurses on it and checks log.part2.txt, and so on. With log.txt,
        /// log.part1.txt and log.part2.txt present, it returns log.part2.txt. If log.part1.txt is
        /// missing, it returns log.txt unchanged.
        /// </summary>
        private string getLastFileName(string lastFileName)
        {
            FileInfo fileInfoTmp = new FileInfo(lastFileName);
            var directoryTmp = Path.GetDirectoryName(lastFileName) + "\\";
            var fileNameTmp = Path.GetFileNameWithoutExtension(lastFileName);
            var extTmp = fileInfoTmp.Extension;

            var partIndex = fileNameTmp.LastIndexOf(".part");
            if (partIndex < 0)
            {
                fileNameTmp = string.Format("{0}{1}", fileNameTmp, ".part1");
                var tmpNextFileName = directoryTmp + fileNameTmp + extTmp;
                if (File.Exists(tmpNextFileName))
                {
                    return getLastFileName(tmpNextFileName);
                }
                else
                {
                    return lastFileName;
                }
            }
            else
            {
                // ".part" is five characters long, so the rest of the name is taken as the number.
                // A name such as "x.partA" does not parse and is returned as is.
                var partIndexStr = fileNameTmp.Substring(partIndex + 5);
                int partIndexInt;
                if (int.TryParse(partIndexStr, out partIndexInt))
                {
                    fileNameTmp = fileNameTmp.Replace(string.Format(".part{0}", partIndexInt), string.Format(".part{0}", partIndexInt + 1));
                    var tmpNextFileName = directoryTmp + fileNameTmp + extTmp;
                    if (File.Exists(tmpNextFileName))
                    {
                        return getLastFileName(tmpNextFileName);
                    }
                }

                return lastFileName;
            }
        }

        /// <summary>
        /// The limit is in binary megabytes: 10 means 10,485,760 bytes, and only a larger file
        /// triggers a rollover. Trace for log.txt: it is copied to log.part1.txt and deleted, then
        /// the name moves on through the second step to log.part2.txt. A file that is already
        /// log.part2.txt moves straight to log.part3.txt without copying.
        /// </summary>
        private void resolveMaxSizeOfLogFileLog()
        {
            if (File.Exists(_logFileName))
            {
                FileInfo fileInfoTmp = new FileInfo(_logFileName);
                if (fileInfoTmp.Length > (_maxlogFileSizeInMegaByte * _megaByte))
                {
                    var directoryTmp = Path.GetDirectoryName(_logFileName) + "\\";
                    var fileNameTmp = Path.GetFileNameWithoutExtension(_logFileName);
                    var extTmp = fileInfoTmp.Extension;

                    var partIndex = fileNameTmp.LastIndexOf(".part");
                    if (partIndex < 0)
                    {
                        fileNameTmp = string.Format("{0}{1}", fileNameTmp, ".part1");
                        var oldFileFullPath = _logFileName;
                        var newFileFullPath = directoryTmp + fileNameTmp + extTmp;

                        try
                        {
                            _logFileMutex.WaitOne();
                            // If log.part1.txt already exists, the copy and delete are skipped and
                            // log.txt stays, but the name still advances.
                            if (!File.Exists(newFileFullPath))
                            {
                                File.Copy(oldFileFullPath, newFileFullPath);
                                File.Delete(oldFileFullPath);
                            }
                        }
                        catch (Exception ex)
                        {
                            throw;
                        }
                        finally
                        {
                            _logFileMutex.ReleaseMutex();
                        }

                        _logFileName = newFileFullPath;
                        // The mutex is bound to the file name, so a new one is created for each
                        // new name.
                        _logFileMutex.Dispose();
                        _logFileMutex = new Mutex(false, string.Format("Global\\{0}", Path.GetFileName(_logFileName)));
                    }

                    partIndex = fileNameTmp.LastIndexOf(".part");
                    var partIndexStr = fileNameTmp.Substring(partIndex + 5);
                    int partIndexInt;
                    if (int.TryParse(partIndexStr, out partIndexInt))
                    {
                        fileNameTmp = fileNameTmp.Replace(string.Format(".part{0}", partIndexInt), string.Format(".part{0}", partIndexInt + 1));
                        _logFileName = directoryTmp + fileNameTmp + extTmp;
                        _logFileMutex.Dispose();
                        _logFileMutex = new Mutex(false, string.Format("Global\\{0}", Path.GetFileName(_logFileName)));
                    }
                }
            }
        }
    }

    /// <summary>
    /// The struct constraint allows any value type, so the constructor rejects non-enum types at
    /// run time with ArgumentException.
    /// </summary>
    public class clsHelper_LogWriterDb<TLogFieldType> : clsHelperBase_LogWriter where TLogFieldType : struct, IConvertible
    {
        protected string _ConnectionString;
        protected string _TableName;

        protected DataSet _LogDs;
        protected DataTable _LogDt;

        /// <summary>
        /// Handlers receive a copy of the rows just sent, taken before the table is cleared.
        /// </summary>
        public event clsHelper_OnLogToDbHandler OnAddLogToDb;

        public clsHelper_LogWriterDb(string prmConnectionString, string prmTableName)
        {
            if (!typeof(TLogFieldType).IsEnum)
            {
                throw new ArgumentException("TLogFieldType must be an enumerated type");
            }

            _ConnectionString = prmConnectionString;
            _TableName = prmTableName;
            initLogDataTable();
        }

        /// <summary>
        /// Fills one row per message in a schema-only table, then sends all of the batch's rows in
        /// one update. A failure anywhere is reported through FireOnLogException and not thrown, so
        /// executeLogWriters never stops the timer because of this writer.
        /// </summary>
        public override void Write()
        {
            try
            {
                bool isDataToWriteExists = false;
                ConcurrentQueue<clsHelper_LogMessage> queueTmp;
                lock (msgQueueSync)
                {
                    queueTmp = MsgQueue;
                    MsgQueue = new ConcurrentQueue<clsHelper_LogMessage>();
                }

                clsHelper_LogMessage cell;
                while (queueTmp.TryDequeue(out cell))
                {
                    bool isLogMessageEmpty = true;
                    var logDtRow = _LogDt.NewRow();

                    DateTime timeStamp = DateTime.MinValue, createdTimeStamp = DateTime.MinValue;

                    foreach (var cellField in cell.Fields)
                    {
                        // The framework name is used only if the table has that column; otherwise
                        // the TLogFieldType name for the same key is tried. A key named in neither
                        // enum is skipped.
                        var fieldName = Enum.GetName(typeof(eLogFieldTypeElralixFw), cellField.Key);
                        if (string.IsNullOrEmpty(fieldName) || !_LogDt.Columns.Contains(fieldName))
                        {
                            fieldName = Enum.GetName(typeof(TLogFieldType), cellField.Key);
                        }

                        if (!string.IsNullOrEmpty(fieldName))
                        {
                            if (_LogDt.Columns.Contains(fieldName))
                            {
                                isDataToWriteExists = true;
                                isLogMessageEmpty = false;
                                if (fieldName == "LogActionTypeID" || fieldName == "EndProcessFlag" || fieldName == "StepNumber")
                                {
                                    // These three columns take ints. A value that does not parse
                                    // leaves the column unset.
                                    var numberField = 0;
                                    if (int.TryParse(cellField.Value, out numberField))
                                    {
                                        logDtRow[fieldName] = numberField;
                                    }
                                }
                                else if (fieldName == "TimeStamp")
                                {
                                    if (DateTime.TryParse(cellField.Value, clsHelperMngBase_Log.DateTimeFormatProvider, System.Globalization.DateTimeStyles.None, out timeStamp))
                                    {
                                        logDtRow[fieldName] = timeStamp;
                                    }
                                }
                                else if (fieldName == "CreatedTimeStamp")
                                {
                                    if (DateTime.TryParse(cellField.Value, clsHelperMngBase_Log.DateTimeFormatProvider, System.Globalization.DateTimeStyles.None, out createdTimeStamp))
                                    {
                                        logDtRow[fieldName] = createdTimeStamp;
                                    }
                                }
                                else
                                {
                                    // Text longer than a column's MaxLength is cut to fit: with
                                    // MaxLength 10, a 14-character value keeps its first 10
                                    // characters. MaxLength is -1 when there is no limit, so those
                                    // values pass whole.
                                    if (cellField.Value != null && _LogDt.Columns[fieldName].MaxLength > 0 && cellField.Value.Length > _LogDt.Columns[fieldName].MaxLength)
                                    {
                                        logDtRow[fieldName] = cellField.Value.Substring(0, _LogDt.Columns[fieldName].MaxLength);
                                    }
                                    else
                                    {
                                        logDtRow[fieldName] = cellField.Value;
                                    }
                                }
                            }
                        }
                    }

                    // A message with no field matching any column adds no row.
                    if (!isLogMessageEmpty)
                    {
                        if (timeStamp != DateTime.MinValue && createdTimeStamp != DateTime.MinValue)
                        {
                            // Filled only when both stamps parsed. Stamps 1.5 seconds apart give
                            // 1500.
                            logDtRow["ElapsedTimeInMilliseconds"] = (timeStamp - createdTimeStamp).TotalMilliseconds;
                        }
                        _LogDt.Rows.Add(logDtRow);
                    }
                }

                // UpdateLogDt reports its own failures, so Clear still runs and the batch is not
                // sent again.
                if (isDataToWriteExists)
                {
                    UpdateLogDt(_LogDs);

                    if (OnAddLogToDb != null)
                    {
                        var newtDt = _LogDt.Copy();
                        OnAddLogToDb(newtDt);
                    }

                    _LogDt.Clear();
                }
            }
            catch (Exception ex)
            {
                FireOnLogException(ex, "clsHelper_LogWriterDb.Write()");
            }
        }

        /// <summary>
        /// The base constructor calls this method, so a derived override runs before the derived
        /// constructor body. If GetLogDs failed, the indexer returns null and the first Write fails
        /// on NewRow; that exception is reported through FireOnLogException.
        /// </summary>
        protected virtual void initLogDataTable()
        {
            _LogDs = GetLogDs();
            _LogDt = _LogDs.Tables[_TableName];
        }

        protected virtual DataSet GetLogDs()
        {
            var ds = new DataSet();
            try
            {
                using (var ado = new clsHelperMngIns_AdoDataSet(_ConnectionString))
                {
                    // "where 1=0" returns no rows, only the table's columns and their MaxLength,
                    // which Write relies on.
                    var dt = ado.GetSelectCommand(string.Format("select * from {0} where 1=0", quoteTableName(_TableName)));
                    dt.TableName = _TableName;
                    ds.Tables.Add(dt);
                }
            }
            catch (Exception ex)
            {
                FireOnLogException(ex, "clsHelper_LogWriterDb.GetLogDs()");
            }

            return ds;
        }

        /// <summary>
        /// Brackets each dot-separated part and doubles any inner ']'. "dbo.Log" becomes
        /// "[dbo].[Log]", and "[dbo].[Log]" stays the same because existing outer brackets are
        /// trimmed first.
        /// </summary>
        private static string quoteTableName(string prmTableName)
        {
            var parts = prmTableName.Split('.');
            for (int i = 0; i < parts.Length; i++)
            {
                parts[i] = "[" + parts[i].Trim().TrimStart('[').TrimEnd(']').Replace("]", "]]") + "]";
            }

            return string.Join(".", parts);
        }

        protected virtual void UpdateLogDt(DataSet prmDs)
        {
            try
            {
                using (var ado = new clsHelperMngIns_AdoDataSet(_ConnectionString))
                {
                    ado.UpdateMultipleDataTables(prmDs);
                }
            }
            catch (Exception ex)
            {
                FireOnLogException(ex, "clsHelper_LogWriterDb.UpdateLogDt()");
            }
        }
    }

    /// <summary>
    /// Reuses the base Write and replaces GetLogDs and UpdateLogDt. Since the base constructor
    /// calls initLogDataTable, these overrides are already in effect during construction.
    /// </summary>
    public class clsHelper_LogWriterDb_SqlCompact<TLogFieldType> : clsHelper_LogWriterDb<TLogFieldType> where TLogFieldType : struct, IConvertible
    {
        public clsHelper_LogWriterDb_SqlCompact(string prmConnectionString, string prmTableName) : base(prmConnectionString, prmTableName)
        {
        }

        protected override void initLogDataTable()
        {
            _LogDs = GetLogDs();
            _LogDt = _LogDs.Tables[_TableName];
        }

        protected override DataSet GetLogDs()
        {
            var ds = new DataSet();
            try
            {
            }
            catch (Exception ex)
            {
                FireOnLogException(ex, "clsHelper_LogWriterDb_SqlCompact.GetLogDs()");
            }

            return ds;
        }

        protected override void UpdateLogDt(DataSet prmDs)
        {
            try
            {
            }
            catch (Exception ex)
            {
                FireOnLogException(ex, "clsHelper_LogWriterDb_SqlCompact.UpdateLogDt()");
            }
        }
    }
}
