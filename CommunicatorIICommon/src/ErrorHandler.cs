using System;
using System.IO;
using System.Runtime.CompilerServices;
using log4net;
using log4net.Config;

namespace CommunicatorIICommon
{
    /// <summary>
    /// The services' common log: every message goes to log4net with the caller's name, file and line.
    /// </summary>
    public static class ErrorHandler
    {
        private static readonly ILog Logger = LogManager.GetLogger(typeof(ErrorHandler));

        /// <summary>
        /// True when the log is not at debug level: files kept for debugging may then be deleted.
        /// </summary>
        public static bool IsLowest => !Logger.IsDebugEnabled;

        public static void Init()
        {
            XmlConfigurator.Configure();
        }

        private static string Format(string message, string member, string file, int line)
        {
            return string.Format("{0}({1}) {2}: {3}", Path.GetFileName(file ?? string.Empty), line, member, message);
        }

        public static void DebugMessage(string message, [CallerMemberName] string member = "", [CallerFilePath] string file = "", [CallerLineNumber] int line = 0)
        {
            Logger.Debug(Format(message, member, file, line));
        }

        public static void DebugRareMessage(string message, [CallerMemberName] string member = "", [CallerFilePath] string file = "", [CallerLineNumber] int line = 0)
        {
            Logger.Debug(Format(message, member, file, line));
        }

        public static void InfoMessage(string message, [CallerMemberName] string member = "", [CallerFilePath] string file = "", [CallerLineNumber] int line = 0)
        {
            Logger.Info(Format(message, member, file, line));
        }

        public static void ErrorMessage(string message, [CallerMemberName] string member = "", [CallerFilePath] string file = "", [CallerLineNumber] int line = 0)
        {
            Logger.Error(Format(message, member, file, line));
        }

        public static void ProcessException(Exception exception, [CallerMemberName] string member = "", [CallerFilePath] string file = "", [CallerLineNumber] int line = 0)
        {
            Logger.Error(Format(exception == null ? string.Empty : exception.Message, member, file, line), exception);
        }
    }
}
