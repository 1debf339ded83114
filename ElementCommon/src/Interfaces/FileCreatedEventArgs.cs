/*
 * Event data for a newly created file: its full path, name and parser folder type. FullPath is
 * fixed at construction, while FileName and FolderType can be reassigned later.
 */
using System;

namespace Element.Common.Interfaces
{
    public class FileCreatedEventArgs : EventArgs
    {
        public FileCreatedEventArgs(string fullPath, string fileName, ParserFolderType folderType)
        {
            FullPath = fullPath;
            FileName = fileName;
            FolderType = folderType;
        }

        public string FullPath { get; }

        public string FileName { get; set; }

        public ParserFolderType FolderType { get; set; }
    }
}
