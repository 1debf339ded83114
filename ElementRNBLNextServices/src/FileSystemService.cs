using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Xml;
using System.Xml.Linq;
using Element.Common.Interfaces;

namespace Element.RNBLNext.Services
{
    /// <summary>
    /// The file access of the HAL transport: writes requests, reads answers and reports the files that the parser
    /// drops into its Complete and Dumped folders.
    /// </summary>
    public class FileSystemService : IFileSystemService
    {
        private const int ReadAttempts = 20;
        private readonly Dictionary<string, FileSystemWatcher> _Watchers = new Dictionary<string, FileSystemWatcher>();

        public event EventHandler<FileCreatedEventArgs> FileCreated;

        public XElement LoadXml(string filePath)
        {
            // The parser may still be writing the answer when its file appears: read it without locking out the writer, until it is whole.
            for (var attempt = 1; ; attempt++)
            {
                try
                {
                    using (var stream = new FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite | FileShare.Delete))
                        return XElement.Load(stream);
                }
                catch (Exception ex) when ((ex is XmlException || ex is IOException) && attempt < ReadAttempts)
                {
                    Thread.Sleep(50);
                }
            }
        }

        public IEnumerable<string> ReadCsvLines(string filePath) => File.ReadAllLines(filePath);

        public void WriteFile(string dstFile, string text) => File.WriteAllText(dstFile, text);

        public void CopyFile(string srcFile, string dstFile) => File.Copy(srcFile, dstFile, true);

        public void DeleteFile(string filePath)
        {
            if (File.Exists(filePath)) File.Delete(filePath);
        }

        public void StartWatchFolder(string folderPath)
        {
            Directory.CreateDirectory(folderPath);
            var folderType = folderPath.TrimEnd('/', '\\').EndsWith("Complete", StringComparison.OrdinalIgnoreCase) ? ParserFolderType.Complete
                : folderPath.TrimEnd('/', '\\').EndsWith("Dumped", StringComparison.OrdinalIgnoreCase) ? ParserFolderType.Dumped
                : ParserFolderType.Inbox;
            var watcher = new FileSystemWatcher(folderPath) { EnableRaisingEvents = false };
            watcher.Created += (sender, e) => FileCreated?.Invoke(this, new FileCreatedEventArgs(e.FullPath, Path.GetFileNameWithoutExtension(e.Name), folderType));
            watcher.EnableRaisingEvents = true;
            lock (_Watchers) _Watchers[folderPath] = watcher;
        }

        public void StopWatchFolder(string folderPath)
        {
            lock (_Watchers)
            {
                if (!_Watchers.TryGetValue(folderPath, out var watcher)) return;
                watcher.Dispose();
                _Watchers.Remove(folderPath);
            }
        }

        public string GetExeFolder() => AppDomain.CurrentDomain.BaseDirectory;

        public string CombinePath(params string[] paths) => Path.Combine(paths);

        public bool Exists(string fullPath) => File.Exists(fullPath) || Directory.Exists(fullPath);
    }
}
