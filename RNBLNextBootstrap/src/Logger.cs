/*
 * Writes messages through a log4net logger named RnblNextLogger, adding a timestamp, managed
 * thread id and process id to each. All four public level methods take one static lock before
 * formatting, because formatLog changes shared state. The first Debug call also carries the record
 * captured at construction, and the first message from each thread is preceded by that thread's
 * current stack trace. Exceptions thrown while formatting or writing are caught and dropped.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Threading;
using Element.Common.Interfaces;
using log4net;
using log4net.Config;

namespace RNBLNext.Bootstrap
{
    class Logger : IRnblLoggerService
    {
        private readonly ILog _Logger;
        /// <summary>
        /// Managed thread ids whose stack has already been written; an empty list marks the first
        /// message of this instance.
        /// </summary>
        private List<int> lstThreads = new List<int>();

        private string _constuctorLogMsg = "";

        public Logger()
        {
            // Loads the log4net settings from the application configuration before the named
            // logger is fetched.
            XmlConfigurator.Configure();

            _Logger = LogManager.GetLogger("RnblNextLogger");

            // Kept until the first Debug call writes it, then cleared, so it appears only once.
            _constuctorLogMsg = string.Format("RnblNextLogger constructor timestamp {0} for process:{1}, stacktrace: {2}", DateTime.Now.ToString("HH:mm:ss.fffff"),Process.GetCurrentProcess().Id, new StackTrace().ToString());
        }

        private string formatLog(string message, bool  IsDebugLevel = false)
        {
            string res = "";

            if (IsDebugLevel)
            {
                if (_constuctorLogMsg != "")
                {
                    res += "------------------------ _constuctorLogMsg " + _constuctorLogMsg + " \n\n----------------------\n";
                    _constuctorLogMsg = "";
                }
            }

            if (lstThreads.Count == 0) {
                res +=  string.Format("---->>>> first entry in log file for the process..... {0}", Process.GetCurrentProcess().Id);
            }

            if (!lstThreads.Contains(Thread.CurrentThread.ManagedThreadId))
            {
                lstThreads.Add(Thread.CurrentThread.ManagedThreadId);
                res += string.Format("----thread {0} stacktrace: \n{1}\n-----------\n", Thread.CurrentThread.ManagedThreadId, new StackTrace().ToString().Replace("exception", "exXception").Replace("error", "err^^or").Replace(" at ", "\t\t@"));
            }


            // Each entry ends as "yyyyMMdd HHmmss.fff (thread)@pid(process) - message"; for
            // example, thread 7, process 1200 and message x end in "(7)@pid(1200) - x".
            res += string.Format("{0} ({1})@pid({2}) - {3}",
                                           DateTime.Now.ToString("yyyyMMdd HHmmss.fff"),
                                           Thread.CurrentThread.ManagedThreadId,
                                           Process.GetCurrentProcess().Id,
                                           message);

            return res;
        }

        private static readonly object SyncObj = new object();

        public void Error(string message)
        {
            lock (SyncObj)
            {
                try
                {
                    _Logger.Error(formatLog(message));
                }
                catch (Exception) { }
            }
        }

        public void Info(string message)
        {
            lock (SyncObj)
            {
                try
                {
                    _Logger.Info(formatLog(message));
                }
                catch (Exception) { }
            }
        }

        public void Warn(string message)
        {
            lock (SyncObj)
            {
                try
                {
                    _Logger.Warn(formatLog(message));
                }
                catch (Exception) { }
            }
        }

        public void Debug(object msg = null, [CallerMemberName] string functionName = null)
        {
            lock (SyncObj)
            {
                try
                {
                    // Convert.ToString turns a null msg into an empty string. Only this level
                    // passes true, so the constructor record is attached to the first Debug
                    // message.
                    _Logger.Debug(formatLog(Convert.ToString(msg), true));
                }
                catch (Exception) { }
            }
        }
    }
}
