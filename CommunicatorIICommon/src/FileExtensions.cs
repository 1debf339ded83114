using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;

namespace CommunicatorIICommon
{
    /// <summary>
    /// File access for the folders used as message queues: a file may still be held by its writer, so each call retries a few times.
    /// </summary>
    public static class FileExtensions
    {
        private const int Attempts = 5;
        private const int RetryMilliseconds = 50;

        private static T Retry<T>(Func<T> action, T failed)
        {
            for (var attempt = 1; ; attempt++)
            {
                try
                {
                    return action();
                }
                catch (Exception e) when (e is IOException || e is UnauthorizedAccessException)
                {
                    if (attempt >= Attempts)
                    {
                        ErrorHandler.ProcessException(e);
                        return failed;
                    }
                    Thread.Sleep(RetryMilliseconds);
                }
            }
        }

        public static bool SafeDelete(this string fileName)
        {
            return Retry(() => { if (File.Exists(fileName)) File.Delete(fileName); return true; }, false);
        }

        public static string SafeRead(this string fileName)
        {
            return Retry(() => File.ReadAllText(fileName), string.Empty);
        }

        public static byte[] SafeReadBytes(this string fileName)
        {
            return Retry(() => File.ReadAllBytes(fileName), null);
        }

        public static bool SafeWrite(this string fileName, string content)
        {
            return Retry(() => { File.WriteAllText(fileName, content); return true; }, false);
        }

        public static bool SafeCopy(this string source, string destination)
        {
            return Retry(() => { File.Copy(source, destination, true); return true; }, false);
        }

        /// <summary>
        /// Drops the characters that XML 1.0 does not allow.
        /// </summary>
        public static string RemoveInvalidXmlChars(this string text)
        {
            if (string.IsNullOrEmpty(text)) return text;
            return new string(text.Where(System.Xml.XmlConvert.IsXmlChar).ToArray());
        }

        /// <summary>
        /// Watches one folder and calls the handler, with itself as sender, for each file created or renamed into it.
        /// </summary>
        public class FileWatcher : FileSystemWatcher
        {
            public FileWatcher(FileSystemEventHandler handler, string folder)
            {
                Directory.CreateDirectory(folder);
                Path = folder;
                NotifyFilter = NotifyFilters.FileName | NotifyFilters.LastWrite | NotifyFilters.CreationTime;
                Created += (sender, e) => handler(this, e);
                Renamed += (sender, e) => handler(this, e);
                Error += (sender, e) => ErrorHandler.ProcessException(e.GetException());
                EnableRaisingEvents = true;
            }
        }
    }
}
