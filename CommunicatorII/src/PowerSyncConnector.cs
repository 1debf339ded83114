/*
 * Exchanges requests with another process through shared folders: the request is written as a file
 * into the inbox folder, and the reply is whatever the watchers of the completed or dumped folders
 * pick up under the same unique file name base. Init must run before Send, because it creates both
 * watchers. Send passes through InternalSend, which holds a mutex for the whole exchange, arms
 * both watchers with a tick-stamped name base, writes the request and waits on the semaphore the
 * watchers release. Both watchers share one static semaphore and one static reply Value, so only
 * one request can be in flight at a time. Send then parses the lowercased reply as XML and accepts
 * it only when the root attribute result is "success".
 */
using System;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Xml;
using CommunicatorIICommon;

namespace CommunicatorII
{
    public static class PowerSyncConnector
    {
        private static readonly ConfigContainer Container = ObjectFactory.Container;

        /// <summary>
        /// Watches the Complete folder, where replies normally arrive.
        /// </summary>
        static MyFileSystemWatcher _watcherOut;
        /// <summary>
        /// Watches the Dumped folder, so a request filed there also ends the wait.
        /// </summary>
        static MyFileSystemWatcher _watcherDumped;

        /// <summary>
        /// An unnamed mutex, not owned at creation, that lets only one InternalSend run at a time,
        /// because the watchers' static Value and semaphore can serve only one request.
        /// </summary>
        static Mutex _mutex = new Mutex(false);

        /// <summary>
        /// Stays null unless Init finds a non-empty name for the assembly's folder.
        /// </summary>
        public static string DebugName = null;

        public static void Init()
        {
            _watcherOut = new MyFileSystemWatcher(Container.PowerFolder.Complete);
            _watcherDumped = new MyFileSystemWatcher(Container.PowerFolder.Dumped);
            string fileSpecPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            // checkoutPath is the parent of the assembly folder, so removing it leaves only the
            // last folder name: for C:\app\bin, "\bin" is left, it is trimmed to "bin" and
            // DebugName becomes "$DEBUGNAME_bin".
            string checkoutPath = Path.GetDirectoryName(fileSpecPath);

            fileSpecPath = fileSpecPath.Replace(checkoutPath, string.Empty);
            if (string.IsNullOrEmpty(fileSpecPath))
            {
                return;
            }
            fileSpecPath = fileSpecPath.Trim(new[] { Path.AltDirectorySeparatorChar, Path.DirectorySeparatorChar });
            if (string.IsNullOrEmpty(fileSpecPath))
            {
                return;
            }
            DebugName = "$DEBUGNAME_" + fileSpecPath;
        }

        private static void DebugPrintAttributes(XmlAttributeCollection collection)
        {
            ErrorHandler.DebugMessage("Attributes:");
            foreach (XmlAttribute attribute in collection)
            {
                ErrorHandler.DebugMessage($"Name = {attribute.Name} Value = {attribute.Value} ");
            }
        }

        /// <summary>
        /// Returns the parsed reply, or null when the reply is empty or is not XML. It throws when
        /// the root element lacks a result attribute or that attribute is not "success".
        /// </summary>
        public static XmlDocument Send(string fileNameBase, string request)
        {
            string Result = InternalSend(fileNameBase, request);
            // The whole reply is lowercased, so attribute names and values are matched in
            // lowercase: result="Success" is accepted too.
            Result = Result.ToLower();

            if (string.IsNullOrEmpty(Result))
            {
                ErrorHandler.ErrorMessage("Received NO reply, reply is empty");
                return null;
            }
            ErrorHandler.DebugMessage($"################# The Reply we received from {fileNameBase} is {Result}");
            XmlDocument doc = new XmlDocument();
            try
            {
                doc.LoadXml(Result);
            }
            catch (Exception)
            {
                ErrorHandler.ErrorMessage("Error LoadXML " + fileNameBase);
                return null;
            }

            XmlAttributeCollection collection = doc?.DocumentElement?.Attributes;

            if (collection == null)
            {
                ErrorHandler.DebugMessage("No attributes in response to " + fileNameBase);
                // Unlike an empty or unparseable reply, which returns null, a reply without a
                // usable result throws to the caller.
                throw new Exception("No attributes in response to " + fileNameBase);
            }


            XmlNode result = collection.GetNamedItem("result");
            if (result == null)
            {
                ErrorHandler.DebugMessage("No result in attributes of response to " + fileNameBase);
                DebugPrintAttributes(collection);
                throw new Exception("No result in attributes of response to " + fileNameBase);
            }
            if (result.Value != "success")
            {
                ErrorHandler.DebugMessage("No success in response to " + fileNameBase);
                ErrorHandler.DebugMessage("Its result = " + result.Value);
                throw new Exception("No success in response to " + fileNameBase);
            }
            return doc;
        }

        /// <summary>
        /// Returns the reply text, or an empty string on time-out or any error; the error is passed
        /// to ErrorHandler rather than thrown.
        /// </summary>
        private static string InternalSend(string fileNameBase, string request)
        {
            string result = string.Empty;
            string inFileName = string.Empty;
            try
            {
                _mutex.WaitOne();

                // The tick count makes each name base unique, so a reply to an earlier request
                // cannot match this one.
                fileNameBase = fileNameBase + @"$CommunicatorII$" + DateTime.Now.Ticks;
                _watcherOut.EnableEvents(fileNameBase);
                _watcherDumped.EnableEvents(fileNameBase);

                inFileName = Container.PowerFolder.InBox.FullFileName(fileNameBase);
                ErrorHandler.DebugMessage("Sent request " + inFileName);
                // Each pass sleeps 150 ms and decrements the count before waiting up to 5 s. With
                // 3 passes the third one throws before its wait, so the time-out comes after two
                // 5-second waits plus about 450 ms. A write that failed is tried again on the next
                // pass.
                int timeOutCount = 3;
                bool sentToInbox = false;
                do
                {
                    if (!sentToInbox)
                    {
                        sentToInbox = inFileName.SafeWrite(request);
                    }
                    timeOutCount--;
                    Thread.Sleep(150);
                    if (timeOutCount <= 0)
                    {
                        ErrorHandler.ErrorMessage(" Received no response for request " + inFileName + " File will be deleted");
                        inFileName.SafeDelete();
                        // The catch below relies on this message prefix to move the request into
                        // the Dumped folder.
                        throw new Exception("No response to " + fileNameBase);
                    }
                }
                while (!MyFileSystemWatcher.WaitForEvent());
                result = MyFileSystemWatcher.Value;
            }
            catch (Exception ex)
            {
                ErrorHandler.ProcessException(ex);
                // Disarming first matters: the copy below lands in the watched Dumped folder and
                // must not be taken as a reply.
                _watcherOut.EnableEvents(string.Empty);
                _watcherDumped.EnableEvents(string.Empty);
                if (ex.Message.StartsWith("No response to"))
                {
                    inFileName.SafeCopy(Container.PowerFolder.Dumped.FullFileName(fileNameBase));
                    inFileName.SafeDelete();
                }
                // An empty result makes Send log "no reply" and return null.
                result = string.Empty;
            }
            finally
            {
                _mutex.ReleaseMutex();
            }

            return result;
        }

        /// <summary>
        /// Both instances share the static semaphore and Value, so a match in either folder wakes
        /// the waiting sender.
        /// </summary>
        private class MyFileSystemWatcher : FileSystemWatcher
        {
            /// <summary>
            /// Starts at zero, so WaitForEvent blocks until a matched file releases it.
            /// </summary>
            private static readonly Semaphore _mySemaphore = new Semaphore(0, 2147483647);
            private static readonly TimeSpan WaitSeconds = TimeSpan.FromSeconds(5);

            /// <summary>
            /// An empty value disarms the watcher: OnFileChange ignores every file.
            /// </summary>
            private string _monitoredFileBase = string.Empty;

            public static string Value { get; private set; }

            public static bool WaitForEvent()
            {
                return _mySemaphore.WaitOne(WaitSeconds, true);
            }

            public void EnableEvents(string monitoredFileBase)
            {
                while (_mySemaphore.WaitOne(0)) { } // a reply that came after its request's time-out must not answer this request
                Value = string.Empty;
                _monitoredFileBase = monitoredFileBase;
            }

            /// <summary>
            /// Files are removed only while ErrorHandler.IsLowest is true; otherwise they stay in
            /// place.
            /// </summary>
            private void Delete(string fileName)
            {
                if (ErrorHandler.IsLowest)
                {
                    fileName.SafeDelete();
                }
            }

            private void OnFileChange(string fileName)
            {
                try
                {
                    if (!string.IsNullOrWhiteSpace(_monitoredFileBase) && fileName.Contains(_monitoredFileBase))
                    {
                        // Clearing the base right away makes the later Changed events for the same
                        // file do nothing, so each arming gives at most one release from this
                        // watcher.
                        _monitoredFileBase = string.Empty;
                        Delete(fileName);

                        // The reply is read from a derived path, not from the file that fired the
                        // event: a trigger base.complete in powerfolder_Complete leads to
                        // base.resp in powerfolder_OutBox. The replacements are case-sensitive,
                        // and a path containing neither string is read as is.
                        fileName = fileName.Replace("complete", "resp");
                        fileName = fileName.Replace("powerfolder_Complete", "powerfolder_OutBox");
                        Value = fileName.SafeRead();
                        Value = Value.RemoveInvalidXmlChars();
                        Value = Value.ToLower();
                        Delete(fileName);
                        // Value is filled before the release, so the waiter wakes to a complete
                        // reply.
                        _mySemaphore.Release();
                    }
                }
                catch (Exception ex)
                {
                    // The error is only logged and the semaphore is not released. The sender then
                    // gets its reply from the other watcher or times out.
                    ErrorHandler.ProcessException(ex);
                }
            }

            /// <summary>
            /// Events are enabled at construction and filtered by the folder's extension. Created,
            /// Changed and Renamed all go to OnFileChange; for a rename this is the new path.
            /// </summary>
            public MyFileSystemWatcher(FolderGroup.FolderBox directory)
            {
                Value = string.Empty;
                BeginInit();
                Path = directory.Name;
                NotifyFilter = NotifyFilters.FileName | NotifyFilters.Attributes | NotifyFilters.LastWrite | NotifyFilters.LastAccess | NotifyFilters.CreationTime;
                Filter = "*" + directory.Ext;
                Created += (sender, e) => OnFileChange(e.FullPath);
                Changed += (sender, e) => OnFileChange(e.FullPath);
                Renamed += (sender, e) => OnFileChange(e.FullPath);
                Error += (sender, errorEventArgs) => ErrorHandler.ProcessException(errorEventArgs.GetException());
                EnableRaisingEvents = true;
                EndInit();

            }
        }
    }
}
