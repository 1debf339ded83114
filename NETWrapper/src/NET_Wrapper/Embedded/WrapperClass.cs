/*
 * Exchanges requests with a gateway through the file system. Each request is a file named by a
 * unique signature and written into an inbox folder. Replies appear as files carrying that
 * signature in the outbox, complete, dumped or uncomplete folders, each watched by a FileWatcher.
 * Init must run first: it reads the folder layout from XML into _folderGroup and starts the
 * watchers. Get, Mdt, FileAttributes and Set build a MyRequest, and SendNewRequest registers it in
 * the shared _requests list, writes its file and blocks on its event. The watcher callback Receive
 * then matches the reply by signature, fills Ret and Result, and signals the waiting caller.
 */
using System;

using ParserUIDLL;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;

using CommunicatorIICommon;

using NMCCommon;

namespace NET_Wrapper.Embedded
{
    
    public static class WrapperClass
    {
        /// <summary>
        /// Counts consecutive GET and ATTRIBUTE reads that returned no data; any such read that
        /// returns data resets it to 0, and MDT reads never touch it.
        /// </summary>
        public static int nNumberOfFailure { get; set; } = 0;
        private static log4net.ILog Logger { get; set; }

        private class MyFolderGroup : FolderGroup
        {
            private const string file = "GWCM_config.xml";
            private const string InboxDir = "InboxDir";
            private const string GWCM_Directories = "GWCM_Directories";

            /// <summary>
            /// Loads GWCM_config.xml from the given folder and reads the first GWCM_Directories and
            /// InboxDir elements; a missing file or element makes this throw, so the constructor
            /// fails.
            /// </summary>
            private static FolderGroup InitConfig(string gwcmFolder)
            {
                var xdoc = new System.Xml.XmlDocument();
                var path = Path.Combine(gwcmFolder, file);
                xdoc.Load(path);

                var baseFolder = xdoc.GetElementsByTagName(GWCM_Directories)[0].InnerText;

                // Differ base folder from in box and out box folder. 
                //e.g. D:\Temp\_Base\Fcp_InboxDir    
                //     D:\Temp\Base_InboxDir
                // 
                //e.g D:\Temp\_Base returns D:\Temp\Fcp
                // 
                //e.g D:\Temp\Base returns D:\Temp
                var inBox = xdoc.GetElementsByTagName(InboxDir)[0].InnerText;
                // Trace: base D:\Temp\_Base and inbox D:\Temp\_Base\Fcp_InboxDir leave
                // "\Fcp_InboxDir", which splits into "Fcp" and "InboxDir", so the name is "Fcp".
                // If the inbox does not contain the base, nothing is removed and the first token
                // is the drive, such as "D:"; if nothing remains, First throws.
                var s = inBox.Replace(baseFolder, string.Empty);
                var ss = s.Split(new char[] { '_', Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar }, StringSplitOptions.RemoveEmptyEntries);
                var sss = ss.First();
                Logger.Debug("Wrapper.MyFolderGroup: BaseFolder = " + baseFolder + " Base = " + sss);

                return new FolderGroup(baseFolder, ss.First());
            }

            public MyFolderGroup(string gwcmFolder) : base(InitConfig(gwcmFolder))
            {
            }
        }

        /// <summary>
        /// Shared by MyRequest and NetQueue for every path they build; it stays null until Init
        /// runs.
        /// </summary>
        static MyFolderGroup _folderGroup;

        /// <summary>
        /// Any AppType other than exactly "Parser" uses the Power folder. MaxTimeout changes only
        /// when the configured value is at least MinTimeout (100 ms); otherwise it keeps its
        /// current value, 2000 ms by default.
        /// </summary>
        public static void Init(log4net.ILog logger, ConfigContainer configContainer, string AppType)
        {
            Logger = logger;
            if (AppType == "Parser")
            {
                _folderGroup = new MyFolderGroup(configContainer.Parser_GwcmFolder);
            }
            else
            {
                _folderGroup = new MyFolderGroup(configContainer.Power_GwcmFolder);
            }
            
            NetQueue.Init();
            if (configContainer.ParserMaxTimeout >= NetQueue.MinTimeout)
            {
                NetQueue.MaxTimeout = configContainer.ParserMaxTimeout;
            }
        }

        /// <summary>
        /// Same path as Get, except that a null result does not change nNumberOfFailure.
        /// </summary>
        public static GwResult Mdt(string controllerID, uint fileID, uint offSet, ushort size, out byte[] data)
        {
            return InternalGet(MyRequest.TypeMdt, controllerID, fileID, offSet, size, out data);
        }

        public static GwResult Get(string controllerID, uint fileID, uint offSet, ushort size, out byte[] data)
        {
            return InternalGet(MyRequest.TypeGet, controllerID, fileID, offSet, size, out data);
        }

        /// <summary>
        /// data is always taken from request.Result, even on failure, and the transport result is
        /// returned before the data is checked. Only an Ok reply is then checked against the
        /// requested size: for example, asking for 16 bytes and getting a 14-byte outbox file gives
        /// DataMismatch while data still holds the 14 bytes. A zero-length reply decodes to an
        /// empty string and also gives DataMismatch.
        /// </summary>
        private static GwResult InternalGet(string type, string controllerID, uint fileID, uint offSet, ushort size, out byte[] data)
        {
            var msg = string.Format("InternalGet: controller id = {0} fileID id = {1} offSet id = {2} size = {3} type = {4}", controllerID, fileID, offSet, size, type);
            Logger.Debug(msg);

            try
            {
                var request = new MyRequest(type, controllerID, fileID, offSet, size);
                var result = NetQueue.SendNewRequest(request);
                data = request.Result;
                if (data == null)
                {
                    if (type != MyRequest.TypeMdt)
                    {
                        nNumberOfFailure++;
                    }
                    Logger.Debug("Result with data == NULL, Number of failure is " + nNumberOfFailure);
                }
                else if (Log4NetHelper.LogLevel == log4net.Core.Level.Debug)
                {
                    // For bytes {1, 255} this logs "read result = 1,255"; the conversion only
                    // happens at Debug level.
                    var numbers = data.Select(x => (int)x).ToArray();
                    Logger.Debug("read result = " + string.Join(",", numbers.ToArray()));
                }
                if (data != null && type != MyRequest.TypeMdt)
                {
                    nNumberOfFailure = 0;
                }
                if (!result.Ok())
                {
                    return result;
                }
                if (System.Text.Encoding.UTF8.GetString(request.Result) == string.Empty || (request.Result.Length != size))
                {
                    return GwResult.DataMismatch;
                }
            }
            catch (Exception e)
            {
                // Any exception, including a failure to write the request file, ends as Fail with
                // null data and leaves the failure counter unchanged.
                Logger.Error("Wrapper.Get ", e);
                data = null;

                return GwResult.Fail;
            }

            return GwResult.Ok;
        }

        public static GwResult FileAttributes(string controllerID, uint fileID, out byte[] ResArr)
        {
            Logger.Debug("Wrapper.FileAttributes was called");

            var size = (ushort)Marshal.SizeOf(typeof(T_FILE_ATTRIBUTES));
            byte[] data;
            var ret = InternalGet(MyRequest.TypeAttribute, controllerID, fileID, 0, size, out data);
            // ResArr stays null for every non-Ok result, including DataMismatch, even when bytes
            // were read.
            ResArr = null;
            if (!ret.Ok())
            {
                return ret;
            }

            ResArr = data;
            return ret;
        }

        /// <summary>
        /// The reply's content is never read; the outcome is only what WaitOne reports. A null data
        /// array throws inside the MyRequest constructor and comes back as Fail.
        /// </summary>
        public static GwResult Set(string controllerID, uint fileID, uint offSet, byte[] data)
        {
            Logger.Debug("Wrapper.Set was called");

            try
            {
                var request = new MyRequest(MyRequest.TypeSet, controllerID, fileID, offSet, data);
                return NetQueue.SendNewRequest(request);
            }
            catch (Exception e)
            {
                Logger.Error("Wrapper.Set ", e);
                return GwResult.Fail;
            }
        }
        /// <summary>
        /// Holds one round trip. The caller blocks in WaitOne while watcher threads call Recevied,
        /// Completed or Failed; _syncO guards the handshake flags and Ret.
        /// </summary>
        public class MyRequest
        {
            public const string TypeGet = "GET";
            public const string TypeSet = "SET";
            public const string TypeMdt = "MDT";
            public const string TypeType = "TYPE";
            public const string TypeAttribute = "ATTRIBUTE";

            public const string MessageHeader = "PARSER_CLIENT$";
            /// <summary>
            /// For GET on controller "1.2.3", file 5, offset 0, size 16, this gives
            /// "PARSER_CLIENT$MESSAGE_ID_&lt;ticks&gt;$GET$1.2.3$5$0$16". The DateTime.Now tick
            /// count comes first, so identical parameters sent at different times get different
            /// signatures.
            /// </summary>
            const string RequestFormat = "PARSER_CLIENT$MESSAGE_ID_{0}${1}${2}${3}${4}${5}";

            public string Signature { get; private set; }

            readonly byte[] _data;

            /// <summary>
            /// Runs once both the outbox reply and the complete marker are seen. Result is stored
            /// before Ret and the event are set, so a woken caller finds the data in place.
            /// </summary>
            private void Finish()
            {
                Logger.Debug("MyRequest.Finish");
                string path = _folderGroup.OutBox.FullFileName(Signature);
                Result = path.SafeReadBytes();
                path.SafeDelete();
                lock (_syncO)
                {
                    Ret = GwResult.Ok;
                    ResetEvent.Set();
                }
            }

            /// <summary>
            /// This and Completed form a two-party handshake: each sets its flag under the lock,
            /// and only the one that finds the other flag already set calls Finish. Finish runs
            /// outside the lock because it does file I/O.
            /// </summary>
            public void Recevied()
            {
                lock (_syncO)
                {
                    _received = true;
                    if (!_completed) return;
                }

                Finish();
            }

            public void Completed(string path)
            {
                path.SafeDelete();
                lock (_syncO)
                {
                    _completed = true;
                    if (!_received) return;
                }

                Finish();
            }
            /// <summary>
            /// Signals without touching Ret, so the caller sees WrapperInitFail for an uncomplete
            /// reply, or the error code Receive stored for a dumped one.
            /// </summary>
            public void Failed(string path)
            {
                path.SafeDelete();
                lock (_syncO)
                {
                    ResetEvent.Set();
                }
            }
            /// <summary>
            /// The event's WaitOne returns false on timeout; the request is then removed from the
            /// pending list, so a late reply finds no match and its file is deleted in Receive.
            /// </summary>
            public GwResult WaitOne(int milliseconds)
            {
                bool timedout = false;
                timedout = ResetEvent.WaitOne(milliseconds);
                if (!timedout)
                {
                    Logger.Debug("Parser received no reply from Gateway Exit on TimeOut the request is " + Signature);
                    NetQueue.RemoveRequestFromRequrstsList(this);
                }
                lock (_syncO)
                {
                    return Ret;
                }
            }

            readonly Object _syncO = new Object();
            bool _received = false;
            bool _completed = false;

            public byte[] Result { get; set; }
            public GwResult Ret { get; set; } = GwResult.WrapperInitFail;
            /// <summary>
            /// An AutoResetEvent lets one Set release exactly one waiting caller.
            /// </summary>
            public AutoResetEvent ResetEvent { get; private set; } = new AutoResetEvent(false);

            public MyRequest(string type, string controllerID, uint fileID, uint offSet, byte[] data)
            {
                _data = data;

                // The cast keeps only the low 16 bits, so a 70000-byte payload is announced as
                // 4464.
                ushort size = (ushort)data.Length;
                
                Signature = string.Format(RequestFormat,
                    DateTime.Now.Ticks, type, controllerID, fileID, offSet, size);
            }

            /// <summary>
            /// Read requests carry no payload; Send then writes an empty file whose name holds the
            /// whole request.
            /// </summary>
            public MyRequest(string type, string controllerID, uint fileID, uint offSet, ushort size)
            {
                _data = null;

                Signature = string.Format(RequestFormat,
                    DateTime.Now.Ticks, type, controllerID, fileID, offSet, size);
            }

            /// <summary>
            /// The payload is first written to a temp file in the Uncomplete folder; its generated
            /// name lacks the message header, so Receive ignores it. Any older inbox file with the
            /// same name is deleted before the copy, and the temp file is removed afterwards.
            /// </summary>
            void SafeWriteBytes()
            {
                var path = _folderGroup.InBox.FullFileName(Signature);
                Logger.Debug(path);
                var file = new System.CodeDom.Compiler.TempFileCollection(_folderGroup.Uncomplete, false);
                string newPath = file.BasePath;
                File.WriteAllBytes(newPath, _data);
                path.SafeDelete();
                File.Copy(newPath, path);
                File.Delete(newPath);
                file.Delete();
            }

            void WriteFileNameOnly()
            {
                var path = _folderGroup.InBox.FullFileName(Signature);
                Logger.Debug(path);

                try
                {
                    // CreateNew throws if a file with this signature already exists. The rethrow
                    // below makes SendNewRequest drop the request.
                    using (var fileStream = new FileStream(path, FileMode.CreateNew, FileAccess.Write, FileShare.Read | FileShare.Write | FileShare.Delete, 8, FileOptions.WriteThrough | FileOptions.Asynchronous))
                    {
                    }
                }
                catch (Exception e)
                {
                    Logger.Error("WriteFileNameOnly failed", e);
                    throw;
                }
            }

            public void Send()
            {
                if (_data == null) WriteFileNameOnly(); else SafeWriteBytes();
            }
        }

        /// <summary>
        /// Keeps the pending requests, which caller threads add and watcher callbacks find and
        /// remove, always under _syncRequests.
        /// </summary>
        public static class NetQueue
        {
            /// <summary>
            /// Serves both as the fixed pause before each wait and as the lowest MaxTimeout that
            /// Init accepts.
            /// </summary>
            public const int MinTimeout = 100;

            private static FileExtensions.FileWatcher _watcherComplete;
            private static FileExtensions.FileWatcher _watcherDumped;
            private static FileExtensions.FileWatcher _watcherOutBox;
            private static FileExtensions.FileWatcher _watcherUncomplete;
            public static int GetNumberOfFailure()
            {
                return nNumberOfFailure;
            }
            /// <summary>
            /// All four watchers report to Receive, which tells the folders apart by comparing
            /// sender with these fields.
            /// </summary>
            public static void Init()
            {
                _watcherComplete = new FileExtensions.FileWatcher(Receive, _folderGroup.Complete);
                _watcherDumped = new FileExtensions.FileWatcher(Receive, _folderGroup.Dumped);
                _watcherOutBox = new FileExtensions.FileWatcher(Receive, _folderGroup.OutBox);
                _watcherUncomplete = new FileExtensions.FileWatcher(Receive, _folderGroup.Uncomplete);
            }
            public static int MaxTimeout = 2000;
            static List<MyRequest> _requests = new List<MyRequest>();
            static Object _syncRequests = new Object();
            static void removeRequest(MyRequest prmRequest)
            {
                lock (_syncRequests)
                {
                    _requests.Remove(prmRequest);
                }
            }
            public static void RemoveRequestFromRequrstsList(MyRequest requestToRemove)
            {
                try
                {
                    WrapperClass.Logger.Debug("Remove the requst because of time out " + requestToRemove.Signature);
                    removeRequest(requestToRemove);
                }
                catch (Exception)
                {
                    throw;
                }
            }
            /// <summary>
            /// For a name containing "$ERR012", the three characters after the marker parse to 12,
            /// which is cast to GwResult. A marker at the very end, fewer than three characters
            /// after it, or non-digits all leave the default UI.
            /// </summary>
            private static GwResult ConvertErrFileNameToGWResult(string strFileName)
            {
                GwResult res = GwResult.UI;
                string strErr = "$ERR";
                try
                {
                    if (strFileName.Contains(strErr))
                    {
                        int iErrIndex = strFileName.IndexOf(strErr);
                        int nNumberPos = iErrIndex + strErr.Length;
                        if (nNumberPos > 0 && nNumberPos < strFileName.Length)
                        {
                            string nNumber = strFileName.Substring(nNumberPos, 3);
                            int iErrNumber = Int32.Parse(nNumber);
                            res = (GwResult)iErrNumber;
                        }
                    }
                }
                catch (Exception ex)
                {
                    Logger.Debug(ex);
                }

                return res;
            }
            /// <summary>
            /// The request is listed before its file is written, so even an immediate reply finds
            /// it; if writing fails, it is removed and the exception goes back to the caller. With
            /// the defaults, a call blocks for at least 100 ms and at most about 2100 ms.
            /// </summary>
            public static GwResult SendNewRequest(MyRequest request)
            {
                lock (_syncRequests)
                {
                    WrapperClass.NetQueue._requests.Add(request);
                }

                try
                {
                    request.Send();
                }
                catch (Exception)
                {
                    removeRequest(request);
                    throw;
                }
                Thread.Sleep(MinTimeout);
                return request.WaitOne(MaxTimeout);
            }

            /// <summary>
            /// Files without the message header are ignored. A headered file that matches no
            /// pending request, such as a reply that arrives after a timeout, is deleted. Matching
            /// uses Contains, so the first listed request whose signature appears in the name wins.
            /// </summary>
            static FileSystemEventHandler Receive = ((sender, eventArgs) =>
            {
                try
                {
                    if (!eventArgs.Name.StartsWith(MyRequest.MessageHeader))
                        return;

                    MyRequest request = null;
                    lock (_syncRequests)
                    {
                        request = _requests.FirstOrDefault(one => eventArgs.Name.Contains(one.Signature));
                    }

                    if (request == null)
                    {
                        eventArgs.FullPath.SafeDelete();
                        return;
                    }

                    if (sender == _watcherUncomplete)
                    {
                        WrapperClass.Logger.Debug("ReceiveUncompleted: " + eventArgs.FullPath);
                        request.Failed(eventArgs.FullPath);
                        WrapperClass.Logger.Debug("Remove the requst " + request.Signature);
                        removeRequest(request);
                    }
                    else if (sender == _watcherComplete)
                    {
                        WrapperClass.Logger.Debug("ReceiveCompleted: " + eventArgs.FullPath);
                        request.Completed(eventArgs.FullPath);
                        // A complete marker that arrives before the outbox reply leaves Ret unset,
                        // so the request stays listed for the outbox event to finish it.
                        if (request.Ret == GwResult.Ok)
                        {
                            WrapperClass.Logger.Debug("Remove the requst " + request.Signature);
                            removeRequest(request);
                        }
                    }
                    else if (sender == _watcherDumped)
                    {
                        WrapperClass.Logger.Debug("ReceiveDumped: " + eventArgs.FullPath);
                        // The error code is stored before Failed signals, so the woken caller
                        // reads it as the result.
                        request.Ret = WrapperClass.NetQueue.ConvertErrFileNameToGWResult(eventArgs.Name);
                        request.Failed(eventArgs.FullPath);
                        WrapperClass.Logger.Debug("Remove the requst " + request.Signature);
                        removeRequest(request);
                    }
                    else if (sender == _watcherOutBox)
                    {
                        WrapperClass.Logger.Debug("ReceiveOutBox: " + eventArgs.FullPath);
                        request.Recevied();
                        if (request.Ret == GwResult.Ok)
                        {
                            WrapperClass.Logger.Debug("Remove the requst " + request.Signature);
                            removeRequest(request);
                        }
                    }
                }
                catch (Exception e)
                {
                    ErrorHandler.ProcessException(e);
                }
            });
        }
    }
}
