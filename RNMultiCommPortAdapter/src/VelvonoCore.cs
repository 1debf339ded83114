// VelvonoCore: the file, XML, watcher, logger and result helpers that VelvonoNetAPI.cs and
// MultiPortAPI.cs call. No other part names this namespace; only the members they call are here.
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;
using System.Threading.Tasks;
using System.Xml.Serialization;

namespace VelvonoCore
{
    // MultiPortAPI sets a good result as Success and VelvonoNetAPI.ExecuteRead reads it as OK:
    // the two names stand for one value.
    public enum resultType
    {
        OK = 0,
        Success = OK,
        Error = 1
    }

    public class clsResult
    {
        public resultType eResultType = resultType.Success;
        public string sErrDateTime = "";
        public string sErrDescription = "";
        public string sMethodName = "";
        public string sClassName = "";
        public string sFreeText = "";

        internal static clsResult Failed(Exception e, string FreeText)
        {
            return new clsResult { eResultType = resultType.Error, sErrDateTime = DateTime.Now.ToString(), sErrDescription = e.Message, sFreeText = FreeText };
        }
    }

    public static class Tools
    {
        public enum eYesNo { No, Yes }

        public enum DataDirection { INPUT, OUTPUT }

        /// <summary>Ends a folder name with a separator and, when asked, creates the folder. An empty name stays empty.</summary>
        public static void ValidateFolderName(ref string FolderName, bool AddSeparator, bool CreateIfMissing, bool MustExist)
        {
            if (string.IsNullOrEmpty(FolderName)) return;
            if (AddSeparator && !FolderName.EndsWith("/") && !FolderName.EndsWith("\\")) FolderName += Path.DirectorySeparatorChar;
            if (CreateIfMissing) Directory.CreateDirectory(FolderName);
            if (MustExist && !Directory.Exists(FolderName)) throw new DirectoryNotFoundException(FolderName);
        }

        public static clsResult File_DeleteOne(string Folder, string FileName)
        {
            try
            {
                File.Delete(Path.Combine(Folder, FileName));
                return new clsResult();
            }
            catch (Exception e) { return clsResult.Failed(e, FileName); }
        }

        public static clsResult File_CreateFromByteArray(string Folder, string FileName, byte[] Data, eYesNo Overwrite, string SubFolder)
        {
            try
            {
                string path = Path.Combine(Folder, SubFolder, FileName);
                using (var stream = new FileStream(path, Overwrite == eYesNo.Yes ? FileMode.Create : FileMode.CreateNew))
                    stream.Write(Data ?? new byte[0], 0, Data == null ? 0 : Data.Length);
                return new clsResult();
            }
            catch (Exception e) { return clsResult.Failed(e, FileName); }
        }

        public static clsResult File_AppendText(string Folder, string FileName, string Text, eYesNo AddTimeStamp, eYesNo AddNewLine, string SubFolder)
        {
            try
            {
                string line = (AddTimeStamp == eYesNo.Yes ? DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss ") : "") + Text + (AddNewLine == eYesNo.Yes ? Environment.NewLine : "");
                File.AppendAllText(Path.Combine(Folder, SubFolder, FileName), line);
                return new clsResult();
            }
            catch (Exception e) { return clsResult.Failed(e, FileName); }
        }

        public static clsResult File_ReadBinaryFile(string Folder, string FileName, ref byte[] Data)
        {
            try
            {
                Data = File.ReadAllBytes(Path.Combine(Folder, FileName));
                return new clsResult();
            }
            catch (Exception e) { return clsResult.Failed(e, FileName); }
        }

        public static clsResult SaveObjectAsXMLFile<T>(string Folder, string FileName, T Obj)
        {
            try
            {
                using (var stream = new FileStream(Path.Combine(Folder, FileName), FileMode.Create))
                    new XmlSerializer(typeof(T)).Serialize(stream, Obj);
                return new clsResult();
            }
            catch (Exception e) { return clsResult.Failed(e, FileName); }
        }

        public static clsResult LoadXMLFileToObject<T>(string Folder, string FileName, ref T Obj)
        {
            try
            {
                using (var stream = File.OpenRead(Path.Combine(Folder, FileName)))
                    Obj = (T)new XmlSerializer(typeof(T)).Deserialize(stream);
                return new clsResult();
            }
            catch (Exception e) { return clsResult.Failed(e, FileName); }
        }

        /// <summary>
        /// Reads (INPUT) or writes (OUTPUT) one little-endian byte, ushort or uint at Index of
        /// Data, and moves Index past it.
        /// </summary>
        public static void ElementConverterA<T>(ref byte[] Data, ref T Value, DataDirection Direction, ref int Index)
        {
            int size = System.Runtime.InteropServices.Marshal.SizeOf(typeof(T));
            if (Direction == DataDirection.INPUT)
            {
                ulong number = 0;
                for (int i = size - 1; i >= 0; i--) number = (number << 8) | Data[Index + i];
                Value = (T)Convert.ChangeType(number, typeof(T));
            }
            else
            {
                ulong number = Convert.ToUInt64(Value);
                for (int i = 0; i < size; i++) Data[Index + i] = (byte)(number >> (8 * i));
            }
            Index += size;
        }
    }

    /// <summary>A folder and file filter to watch, with optional handlers for created and changed files.</summary>
    public class WatcherSetting
    {
        public string Folder, Filter, Description;
        public NotifyFilters Filters;
        public FileSystemEventHandler OnCreated, OnChanged;

        public WatcherSetting(string Folder, string Filter, string Description, NotifyFilters Filters, FileSystemEventHandler OnCreated, FileSystemEventHandler OnChanged)
        {
            this.Folder = Folder;
            this.Filter = Filter;
            this.Description = Description;
            this.Filters = Filters;
            this.OnCreated = OnCreated;
            this.OnChanged = OnChanged;
        }
    }

    /// <summary>Watches folders and waits for a file to appear in one of them.</summary>
    public class RFileSystemWatcher
    {
        private const int POLL_TIME = 100;
        private readonly List<WatcherSetting> m_settings;
        private readonly List<FileSystemWatcher> m_watchers = new List<FileSystemWatcher>();
        private readonly AutoResetEvent m_fileSeen = new AutoResetEvent(false);

        public bool IsFileReady { get; private set; }

        public RFileSystemWatcher(List<WatcherSetting> Settings)
        {
            m_settings = Settings;
        }

        public void StartWatchAll()
        {
            foreach (WatcherSetting setting in m_settings)
            {
                var watcher = new FileSystemWatcher(setting.Folder, setting.Filter) { NotifyFilter = setting.Filters };
                watcher.Created += (s, e) => m_fileSeen.Set();
                watcher.Changed += (s, e) => m_fileSeen.Set();
                if (setting.OnCreated != null) watcher.Created += setting.OnCreated;
                if (setting.OnChanged != null) watcher.Changed += setting.OnChanged;
                watcher.EnableRaisingEvents = true;
                m_watchers.Add(watcher);
            }
        }

        /// <summary>
        /// Waits up to TimeOut milliseconds for Folder/FileName and sets IsFileReady. It blocks
        /// and returns a finished task, so an awaiting caller goes on on its own thread.
        /// </summary>
        public Task WaitForFile(string Folder, string FileName, int TimeOut)
        {
            string path = Path.Combine(Folder, FileName);
            DateTime end = DateTime.Now.AddMilliseconds(TimeOut);
            IsFileReady = File.Exists(path);
            while (!IsFileReady && DateTime.Now < end)
            {
                m_fileSeen.WaitOne(POLL_TIME);
                IsFileReady = File.Exists(path);
            }
            return Task.FromResult(IsFileReady);
        }
    }

    public class LoggerDefinition
    {
        public string Folder, FileName, Version, ArchiveFolder;
        public int DaysToKeep, MaxFileSizeMB;
        public bool WriteInfo, WriteDebug, WriteErrors;

        public LoggerDefinition(string Folder, string FileName, string Version, string ArchiveFolder, int DaysToKeep, int MaxFileSizeMB, bool WriteInfo, bool WriteDebug, bool WriteErrors)
        {
            this.Folder = Folder;
            this.FileName = FileName;
            this.Version = Version;
            this.ArchiveFolder = ArchiveFolder;
            this.DaysToKeep = DaysToKeep;
            this.MaxFileSizeMB = MaxFileSizeMB;
            this.WriteInfo = WriteInfo;
            this.WriteDebug = WriteDebug;
            this.WriteErrors = WriteErrors;
        }
    }

    /// <summary>Writes the adapter's log lines to the definition's file; with no folder nothing is written.</summary>
    public class Logger
    {
        private readonly LoggerDefinition m_definition;
        private readonly object m_lock = new object();

        public Logger(LoggerDefinition Definition)
        {
            m_definition = Definition;
        }

        public string CreateLoggerInfoLine(string Module, string Function, byte Controller, int Table, string Text, int Attempt, bool WriteAnyway, bool ShowMiliSec, string DebugModule, bool WriteToDebugModuleOnly, bool EmphasisMsg)
        {
            return Line("INFO", Module, Function, Controller, Table, Text, Attempt, ShowMiliSec) + (EmphasisMsg ? " !!!" : "");
        }

        public string CreateLoggerErrorLine(string Module, string Function, byte Controller, int Table, string Text, int Attempt, bool ShowMiliSec, string DebugModule)
        {
            return Line("ERROR", Module, Function, Controller, Table, Text, Attempt, ShowMiliSec);
        }

        public void WriteLine(string LogLine)
        {
            if (string.IsNullOrEmpty(m_definition.Folder)) return;
            lock (m_lock)
            {
                Directory.CreateDirectory(m_definition.Folder);
                File.AppendAllText(Path.Combine(m_definition.Folder, m_definition.FileName), LogLine + Environment.NewLine);
            }
        }

        private static string Line(string Kind, string Module, string Function, byte Controller, int Table, string Text, int Attempt, bool ShowMiliSec)
        {
            string time = DateTime.Now.ToString(ShowMiliSec ? "yyyy-MM-dd HH:mm:ss.fff" : "yyyy-MM-dd HH:mm:ss");
            return $"{time} {Kind} {Module}.{Function} controller:{Controller} table:{Table} attempt:{Attempt} {Text}";
        }
    }
}
