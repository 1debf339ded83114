/*
 * Sends a request to another process through files and blocks until its reply arrives. Init starts
 * two watchers, one on the parser's Complete folder and one on its Dumped folder. Send passes the
 * request to InternalSend, which holds a mutex while it tags the name with a tick count, arms both
 * watchers with that name, writes the request into InBox and waits on a semaphore. When a watcher
 * sees a file matching the tag, it reads the reply from OutBox into a static Value and releases
 * the semaphore. Send then parses that text as XML and accepts it only when the root's result
 * attribute is success.
 */
using System;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Xml;
using CommunicatorIICommon;

namespace CommunicatorII
{
    public static class SyncConnector
    {
        /// <summary>
        /// Both watchers share the static semaphore and Value, so a reply in either folder wakes
        /// the same waiting sender. This is why InternalSend holds a mutex and keeps only one
        /// request in flight.
        /// </summary>
        private class MyFileSystemWatcher : FileSystemWatcher
        {
            private static readonly Semaphore _mySemaphore = new Semaphore(0, int.MaxValue);
            private static readonly TimeSpan WaitSeconds = TimeSpan.FromSeconds(5);
            /// <summary>
            /// Empty means no request is pending. OnFileChange clears it after the first match, so
            /// a repeated event for the same reply is ignored.
            /// </summary>
            private string _monitoredFileBase = string.Empty;

            /// <summary>
            ///     this contain the value result in disk
            ///     this value read after wait for event
            /// </summary>
            public static string Value { get; private set; }

            public static bool WaitForEvent()
            {
                // True when a reply released the semaphore before the time-out, and that release
                // is used up. False after five seconds with no release.
                return _mySemaphore.WaitOne(WaitSeconds, true);
            }

            /// <summary>
            ///     every time we send new request we wait for event the cause of MyFileSystemWatcher.
            ///     before we send the request we write in _monitoredFileBase the file name we waiting for many the FileSystemWatcher
            ///     return also the file we not waiting for
            ///     so we check that only the file we are waiting for and reset _Monitored_File_base to register another file.
            /// </summary>
            /// <param name="monitoredFileBase"></param>
            public void EnableEvents(string monitoredFileBase)
            {
                while (_mySemaphore.WaitOne(0)) { } // a reply that came after its request's time-out must not answer this request
                Value = string.Empty;
                _monitoredFileBase = monitoredFileBase;
                // Drained again after the new name is set, so a release from an older reply that
                // landed between the two drains is discarded too.
                while (_mySemaphore.WaitOne(0)) { }
            }

            private void Delete(string fileName)
            {
                if (ErrorHandler.IsLowest)
                    FileExtensions.SafeDelete(fileName);
            }

            private void OnFileChange(string fileName)
            {
                try
                {
                    if (string.IsNullOrWhiteSpace(_monitoredFileBase))
                    {
                        ErrorHandler.DebugMessage(string.Format("Received reply but we have no request so ignor the file {0} ", fileName));
                    }
                    else if (fileName.Contains(_monitoredFileBase))
                    {
                        // The match is a substring test on the full path, so the tick count
                        // appended in InternalSend is what separates this request from older ones.
                        _monitoredFileBase = string.Empty; // now we closed file source
                        Delete(fileName);
                        // The created file only signals completion; the reply body is in its resp
                        // counterpart in OutBox. The first Replace is case-sensitive, so it leaves
                        // parserfolder_Complete alone for the second one to turn into
                        // parserfolder_OutBox.
                        fileName = fileName.Replace("complete", "resp");
                        fileName = fileName.Replace("parserfolder_Complete", "parserfolder_OutBox");
                        Value = fileName.SafeRead();
                        Value = Value.RemoveInvalidXmlChars();
                        // Because the text is lowercased, Send looks up result and success in
                        // lowercase.
                        Value = Value.ToLower(); // bug fix, xml is lower sometime
                        Delete(fileName);
                        // Value is set before the release, so the sender that reads it after
                        // WaitForEvent sees this reply.
                        _mySemaphore.Release();
                    }
                    else if (!fileName.Contains("CommII"))
                    {
                        ErrorHandler.DebugMessage(string.Format("Received reply but not related to communicatorII so ignor the file {0} ", fileName));
                    }
                    else
                    {
                        //there is a problem and even we erase the disk we need to delete it here
                        Delete(fileName);
                        // A CommII file that is not the pending one is deleted together with its
                        // resp counterpart, whose name is mapped the same way as above.
                        fileName = fileName.Replace("complete", "resp");
                        fileName = fileName.Replace("parserfolder_Complete", "parserfolder_OutBox");
                        Delete(fileName);
                    }
                }
                catch (Exception ex)
                {
                    // Errors are reported and swallowed, so the sender is not woken and ends in
                    // its time-out.
                    ErrorHandler.ProcessException(ex);
                }
            }

            public MyFileSystemWatcher(FolderGroup.FolderBox directory)
            {
                Value = string.Empty;
                BeginInit();
                Path = directory.Name;
                NotifyFilter = NotifyFilters.FileName | NotifyFilters.Attributes | NotifyFilters.LastWrite | NotifyFilters.LastAccess | NotifyFilters.CreationTime;
                Filter = "*" + directory.Ext;
                // every file from CS create will push here.
                Created += (sender, e) => OnFileChange(e.FullPath);
                Error += (sender, errorEventArgs) => ErrorHandler.ProcessException(errorEventArgs.GetException());
                EnableRaisingEvents = true;
                EndInit();
            }
        }

        /// <summary>
        ///     get send to communicator die to communicator file for delete and complete for access with the service access to the
        ///     http
        /// </summary>
        private static readonly ConfigContainer Container = ObjectFactory.Container;

        private static MyFileSystemWatcher _watcherOut;
        private static MyFileSystemWatcher _watcherDumped;

        private static Mutex _mutex = new Mutex(false);

        /// <summary>
        /// Both watchers stay null until this runs, so Init must come before any Send.
        /// </summary>
        public static void Init()
        {
            _watcherOut = new MyFileSystemWatcher(Container.ParserFolder.Complete);
            _watcherDumped = new MyFileSystemWatcher(Container.ParserFolder.Dumped);

            // DebugName is the last folder of the assembly's directory. For C:\App\Bin, the parent
            // C:\App is removed, leaving \Bin; the trim leaves Bin, and DebugName becomes
            // $DEBUGNAME_Bin. It stays null if nothing is left.
            var location = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            var previousFolder = Path.GetDirectoryName(location);

            location = location.Replace(previousFolder, string.Empty);
            if (string.IsNullOrEmpty(location))
                return;
            location = location.Trim(Path.AltDirectorySeparatorChar, Path.DirectorySeparatorChar);
            if (string.IsNullOrEmpty(location))
                return;

            DebugName = "$DEBUGNAME_" + location;
        }

        public static string DebugName = null;

        private static void DebugPrintAttributes(XmlAttributeCollection collection)
        {
            ErrorHandler.DebugMessage("Attributes:");
            foreach (XmlAttribute attribute in collection)
                ErrorHandler.DebugMessage(string.Format("Name = {0} Value = {1} ", attribute.Name, attribute.Value));
        }

        public static XmlDocument Send(string fileNameBase, string request)
        {
            var value = string.Empty;
            value = InternalSend(fileNameBase, request);

            // InternalSend returns empty both for an empty reply and for any failure other than a
            // time-out. Either case gives null here rather than an exception.
            if (string.IsNullOrEmpty(value))
            {
                ErrorHandler.ErrorMessage("Received NO reply, reply is empty");
                return null; 
            }

            var document = new XmlDocument();
            try
            {
                document.LoadXml(value);
            }
            catch (Exception)
            {

                ErrorHandler.DebugMessage("Error LoadXML  "+fileNameBase + "The Time is " + DateTime.Now.ToString("dd-MM-yyyy-hh-mm-ss-ffff")); 
                throw new Exception(string.Format("Error load xml {0}", fileNameBase));
            }
            var xmlAttributeCollection = document?.DocumentElement?.Attributes;
            if (xmlAttributeCollection == null)
            {
                ErrorHandler.ErrorMessage(string.Format("No attributes in response to {0}", fileNameBase));
                throw new Exception(string.Format("No attributes in response to {0}", fileNameBase));
            }    
            var result = xmlAttributeCollection.GetNamedItem("result");
            if (result == null)
            {
                ErrorHandler.ErrorMessage(string.Format("No result in attributes of response to {0}", fileNameBase));
                DebugPrintAttributes(xmlAttributeCollection);
                throw new Exception(string.Format("No result in attributes of response to {0}", fileNameBase));
            }  
            if (result.Value != "success")
            {
                ErrorHandler.ErrorMessage(string.Format("No success in response to {0}", fileNameBase));
                ErrorHandler.ErrorMessage(string.Format("Its result = {0}", result.Value));
                throw new Exception(string.Format("No success in response to {0}", fileNameBase));
            }

            return document;
        }

        
        private static string InternalSend(string fileNameBase, string request)
        {
            var value = string.Empty;
            try
            {
                _mutex.WaitOne();
                //we wait for outPort fileWatcher. 
                //we change fileName to use ticks. 
                fileNameBase += "$CommunicatorII$" + DateTime.Now.Ticks;
                // Both watchers are armed before the request is written, so a reply that arrives
                // at once is not missed.
                _watcherOut.EnableEvents(fileNameBase);
                _watcherDumped.EnableEvents(fileNameBase);
                var fullFilePath = Container.ParserFolder.InBox.FullFileName(fileNameBase);
                ErrorHandler.DebugMessage(string.Format("Sent request {0}", fullFilePath)); 
                // Trace: pass one writes the file, counter becomes 2, and the loop sleeps 150 ms
                // and waits up to 5 s. With no reply, pass two rewrites only if the write failed,
                // counter becomes 1, and it waits again. Pass three drops counter to 0, deletes
                // the request and throws, so a request gets at most two 5-second waits.
                var counter = 3;
                var isRequestWritten = false;
                do
                {
                    if (!isRequestWritten)//if the file is already written no need to write again. we have first 3 attempts 150 ms each.
                        isRequestWritten = fullFilePath.SafeWrite(request);
                    counter--;
                    Thread.Sleep(150);

                    ErrorHandler.DebugMessage("+++++++++++++++++++++++++  Counter value is  " + counter);


                    if (counter <= 0)
                    {
                        ErrorHandler.ErrorMessage(" Received no response for request " + fullFilePath + " File will be deleted");
                        fullFilePath.SafeDelete();
                        throw new Exception(string.Format("No response to {0}", fileNameBase));
                    }
                } while (!MyFileSystemWatcher.WaitForEvent());
                value = MyFileSystemWatcher.Value;
                ErrorHandler.DebugMessage(" Received response for request the response is  " + MyFileSystemWatcher.Value);

            }
            catch (Exception ex)
            {
                // Only the time-out exception reaches the caller; any other failure becomes an
                // empty reply. The finally block releases the mutex on every path.
                if (ex.Message.StartsWith("No response to"))
                    throw (ex);
                value = string.Empty;
            }
            finally
            {
                _mutex.ReleaseMutex();
            }
            return value;
        }
    }
}
