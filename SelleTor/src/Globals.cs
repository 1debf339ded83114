/*
 * Static helpers build a local-time stamp, point the log4net appender named CollectorFileAppender
 * at a Logs folder under a given path, and move a path from drive C: to D: when D: exists. Both
 * file helpers swallow exceptions: a missing appender leaves logging unchanged, and a failed
 * switch returns the input path.
 */
using log4net.Appender;
using System;
using System.IO;
using System.Linq;

namespace SelleTor
{
    public static class Globals
    {
        public static string GetDateTimeString()
        {
            // Hours use the 24-hour clock and fields run from largest to smallest, so these
            // strings sort in time order.
            return DateTime.Now.ToString("yyyyMMddHHmmss");
        }


        public static void SetLoggerPath(string path)
        {
            // Change logger path
            try
            {
                var collectorFileAppender = (FileAppender)log4net.LogManager.GetRepository().GetAppenders().FirstOrDefault(x => x.Name == "CollectorFileAppender");
                if (collectorFileAppender == null)
                {
                    return;
                }

                collectorFileAppender.File = path + "\\Logs\\HistoryCollector.log";
                // The new File value only takes effect after ActivateOptions.
                collectorFileAppender.ActivateOptions();
            }
            catch (Exception)
            {
                // Ignore...
            }
        }


        public static string SwitchPathToDriveDIfAvailable(string path)
        {
            var newUnityPath = string.Empty;
            if (Directory.Exists(@"d:\"))
            {
                try
                {
                    // Every "c:\" or "C:\" in the string is replaced, not just a leading one, and
                    // a path without either is kept but still created if missing.
                    newUnityPath = path.Replace(@"c:\", @"d:\").Replace(@"C:\", @"D:\");
                    if (!Directory.Exists(newUnityPath))
                    {
                        Directory.CreateDirectory(newUnityPath);
                    }
                }
                catch (Exception)
                {
                    newUnityPath = string.Empty;
                }
            }

            return !string.IsNullOrWhiteSpace(newUnityPath) ? newUnityPath : path;
        }
    }
   
}
