/*
 * File access abstraction: XML and CSV reading, file write, copy and delete, path helpers, and
 * folder watching. The FileCreated event reports new files in watched folders between
 * StartWatchFolder and StopWatchFolder calls.
 */
using System;
using System.Collections.Generic;
using System.Xml.Linq;

namespace Element.Common.Interfaces
{
    public interface IFileSystemService
    {
        event EventHandler<FileCreatedEventArgs> FileCreated;

        XElement LoadXml(string filePath);

        IEnumerable<string> ReadCsvLines(string filePath);

        void WriteFile(string dstFile, string text);

        void CopyFile(string srcFile, string dstFile);

        void DeleteFile(string filePath);

        void StartWatchFolder(string folderPath);

        void StopWatchFolder(string folderPath);

        string GetExeFolder();

        string CombinePath(params string[] paths);

        bool Exists(string fullPath);
    }

    /// <summary>
    /// CompleteXmlFolder and DumptedXmlFolder are aliases with the same values as Complete and
    /// Dumped, so they compare equal to them.
    /// </summary>
    public enum ParserFolderType { Complete, Dumped, Inbox, CompleteXmlFolder = Complete, DumptedXmlFolder = Dumped }
}
