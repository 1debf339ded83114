/*
 * Exchanges messages with a controller by dropping request files into a folder and waiting for
 * another process to answer with files in other folders. Each request gets a file name that
 * encodes a GUID, message type, controller ID, packed command and version, offset and size, and
 * that same name, with other extensions, is used to find the answer. The byte-array path waits for
 * a .complete marker and then reads binary data from the matching .resp file, while the XML path
 * waits for the .resp file itself and parses it as XML; either path stops early when a matching
 * .err file appears in the dump folder. The length of each wait comes from the message size and
 * two serial line speeds, and the retry count caps how many waits happen. CreateRequestFile has to
 * run before the wait loop, because it clears the ready flag and sets the shared file name that
 * the loop looks for. GlobalUtils appends text lines to log files in a static folder.
 */
using GatewayCommObjects;
using VelvonoCore;
using System;
using System.Collections.Generic;
using System.IO;
using System.Text.RegularExpressions;
using System.Threading;
using System.Threading.Tasks;
using System.Xml.Linq;
using System.Xml.Serialization;
using static VelvonoCore.Tools;
using static RN_MultiCommPortAdapter.VelvonoNetAPI;

namespace RN_MultiCommPortAdapter
{
    /// <summary>
    /// An instance holds the state of one request at a time: each CreateRequestFile call overwrites
    /// the file name, GUID tag and ready flag, so overlapping requests on the same instance share
    /// these fields.
    /// </summary>
    internal class MultiPortAPI
    {
        #region Constants

        /// <summary>
        /// Fixed millisecond terms that SetRequestTimeOut adds on top of the size-based transfer
        /// times.
        /// </summary>
        private const int DEVICE_PROCESS_TIME = 500;
        /// <summary>
        /// Used in two ways: as the one-second sleep between polls in the byte path, and as the
        /// milliseconds-per-second factor in DataTerminalTimeout.
        /// </summary>
        private const int DEVICE_SAVE_TIME = 1000;
        private const int BUSY_HOLD_TIME = 500;
        private const int DATA_HOLD_TIME = 30;
        /// <summary>
        /// Line speed for the second transfer leg in the timeout sum; the configured baud rate
        /// covers the first leg.
        /// </summary>
        private const int DEVICE_BAUD_RATE = 9600;
        private const int WAIT_FOR_PARSI = 1500;

        #endregion //Constants
        #region Parameters

        /// <summary>
        /// GUID plus a cmd/ver tag (and a room tag on the XML path); it becomes the second
        /// $-separated field of the request file name.
        /// </summary>
        private string m_strGd;
        /// <summary>
        /// Extra milliseconds that go into the next timeout only; SetRequestTimeOut sets it back to
        /// zero after using it.
        /// </summary>
        private int m_intTableDelay;
        /// <summary>
        /// Watches the complete folder for *.complete and the dump folder for *.err; execMessage
        /// waits on it for one named file at a time.
        /// </summary>
        private VelvonoCore.RFileSystemWatcher m_objWatcher;
        
        /// <summary>
        /// CreateRequestFile sets it to false, and it becomes true once a response, a complete
        /// marker or an error file is found; the wait loops end when it is true.
        /// </summary>
        private bool m_boolIsReadyResponse = false;
        /// <summary>
        /// Base name without extension, shared by the request file and the answer files that are
        /// looked for. The byte path can replace it with the full name of an error file it finds.
        /// </summary>
        private string m_strFileName = "";
        /// <summary>
        /// Upper bound on the number of wait-loop passes per request; each pass waits at most one
        /// computed timeout.
        /// </summary>
        private int m_intNumberOfRetrays;
        /// <summary>
        /// The folder-only constructor never assigns this, so in that case the ?.Invoke calls write
        /// nothing.
        /// </summary>
        private DelegateWriteToLog m_funcWriteToLog;

        // config
        private string m_strVelvonoNetFolderLocationRequest = "";
        private string m_strVelvonoNetFolderLocationResponse = "";
        private string m_strVelvonoNetFolderLocationComplete = "";
        /// <summary>
        /// Folder where error files land; both execMessage variants look here for files named after
        /// the request.
        /// </summary>
        private string m_strVelvonoNetFolderLocationDumpt = "";
        /// <summary>
        /// Per-wait timeout in milliseconds, computed again from the message size for every
        /// request.
        /// </summary>
        private int m_intWaitTimeForResponse = 0;
        private int m_intDeviceDelayTime = 1;
        /// <summary>
        /// Speed used for the first transfer leg in the timeout calculation.
        /// </summary>
        private int m_intBaudrate = 9600;
        private int m_intMsgSize = 0;
        private string m_strDebugFolder = "";

        #endregion //Parameters

        #region Construction

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="RequestFolder"></param>
        /// <param name="ResponseFolder"></param>
        /// <param name="CompleteFolder"></param>
        /// <param name="DumptFolder"></param>
        /// <param name="Baudrate"></param>
        /// <param name="NumberOfRetrays"></param>
        /// <param name="LogsFolder"></param>
        /// <param name="SavedFilesForDebugFolder">Path to Folder once we want to save file requests or responses only for debugging porpose.</param>
        ///
        public MultiPortAPI( int DeviceDelayTime,string RequestFolder, string ResponseFolder, string CompleteFolder, string DumptFolder, int Baudrate, int NumberOfRetrays, string LogsFolder, string SavedFilesForDebugFolder = "")
        {
            m_strDebugFolder = SavedFilesForDebugFolder;

            m_strVelvonoNetFolderLocationRequest     = RequestFolder;
            m_strVelvonoNetFolderLocationResponse    = ResponseFolder;
            m_strVelvonoNetFolderLocationComplete    = CompleteFolder;
            m_strVelvonoNetFolderLocationDumpt       = DumptFolder;
            m_intBaudrate = Baudrate;
            m_intNumberOfRetrays = NumberOfRetrays;
            m_intDeviceDelayTime = DeviceDelayTime;


            // ValidateFolderName takes each path by ref, so the stored value is whatever it leaves
            // there; later code joins these folders to file names by plain concatenation.
            VelvonoCore.Tools.ValidateFolderName(ref LogsFolder, true, true, false);
            VelvonoCore.Tools.ValidateFolderName(ref m_strVelvonoNetFolderLocationRequest, true, true, false);
            VelvonoCore.Tools.ValidateFolderName(ref m_strVelvonoNetFolderLocationResponse, true, true, false);
            VelvonoCore.Tools.ValidateFolderName(ref m_strVelvonoNetFolderLocationComplete, true, true, false);
            VelvonoCore.Tools.ValidateFolderName(ref m_strVelvonoNetFolderLocationDumpt, true, true, false);

            // prepare watcher for complete files
            List<VelvonoCore.WatcherSetting> WatcherToStart = new List<VelvonoCore.WatcherSetting>();
            // The first setting covers *.complete markers in the complete folder; the second
            // covers *.err files in the dump folder.
            VelvonoCore.WatcherSetting oWatcher = new WatcherSetting(m_strVelvonoNetFolderLocationComplete, "*.complete", "", System.IO.NotifyFilters.FileName | System.IO.NotifyFilters.DirectoryName | System.IO.NotifyFilters.LastWrite | System.IO.NotifyFilters.LastAccess, null, null);
            WatcherToStart.Add(oWatcher);

            // prepare watcher for error files
            oWatcher = new WatcherSetting(m_strVelvonoNetFolderLocationDumpt, "*.err", "", System.IO.NotifyFilters.FileName | System.IO.NotifyFilters.DirectoryName | System.IO.NotifyFilters.LastWrite | System.IO.NotifyFilters.LastAccess, null, null);
            WatcherToStart.Add(oWatcher);

            // start watchers
            m_objWatcher = new VelvonoCore.RFileSystemWatcher(WatcherToStart);
            // Started once here and shared by every later request on this instance.
            m_objWatcher.StartWatchAll();

            // Null-conditional call; this overload assigns nothing to the delegate, so no line is
            // written.
            m_funcWriteToLog?.Invoke("MultiPortAPI", "ctor", 0, 0, "Start Multi API", 0, false, false, "", false, true, true);
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="RequestFolder"></param>
        /// <param name="ResponseFolder"></param>
        /// <param name="CompleteFolder"></param>
        /// <param name="DumptFolder"></param>
        /// <param name="Baudrate"></param>
        /// <param name="NumberOfRetrays"></param>
        /// <param name="WriteToLog"></param>
        /// <param name="SavedFilesForDebugFolder">Path to Folder once we want to save file requests or responses only for debugging porpose.</param>
        ///
        public MultiPortAPI(int DeviceDelayTime,string RequestFolder, string ResponseFolder, string CompleteFolder, string DumptFolder, int Baudrate, int NumberOfRetrays, ref DelegateWriteToLog WriteToLog, string SavedFilesForDebugFolder = "")
        {
            m_strDebugFolder = SavedFilesForDebugFolder;
            
            // The ref delegate is copied into the field, so if the caller later reassigns its own
            // variable this instance is not affected.
            m_funcWriteToLog = WriteToLog;
            m_strVelvonoNetFolderLocationRequest     = RequestFolder;
            m_strVelvonoNetFolderLocationResponse    = ResponseFolder;
            m_strVelvonoNetFolderLocationComplete    = CompleteFolder;
            m_strVelvonoNetFolderLocationDumpt       = DumptFolder;
            m_intBaudrate = Baudrate;
            m_intNumberOfRetrays = NumberOfRetrays;
            m_intDeviceDelayTime = DeviceDelayTime;


            // Unlike the other constructor, this one does not validate a log folder.
            VelvonoCore.Tools.ValidateFolderName(ref m_strVelvonoNetFolderLocationRequest, true, true, false);
            VelvonoCore.Tools.ValidateFolderName(ref m_strVelvonoNetFolderLocationResponse, true, true, false);
            VelvonoCore.Tools.ValidateFolderName(ref m_strVelvonoNetFolderLocationComplete, true, true, false);
            VelvonoCore.Tools.ValidateFolderName(ref m_strVelvonoNetFolderLocationDumpt, true, true, false);

            // prepare watcher for complete files
            List<VelvonoCore.WatcherSetting> WatcherToStart = new List<VelvonoCore.WatcherSetting>();
            VelvonoCore.WatcherSetting oWatcher = new WatcherSetting(m_strVelvonoNetFolderLocationComplete, "*.complete", "", System.IO.NotifyFilters.FileName | System.IO.NotifyFilters.DirectoryName | System.IO.NotifyFilters.LastWrite | System.IO.NotifyFilters.LastAccess, null, null);
            WatcherToStart.Add(oWatcher);

            // prepare watcher for error files
            oWatcher = new WatcherSetting(m_strVelvonoNetFolderLocationDumpt, "*.err", "", System.IO.NotifyFilters.FileName | System.IO.NotifyFilters.DirectoryName | System.IO.NotifyFilters.LastWrite | System.IO.NotifyFilters.LastAccess, null, null);
            WatcherToStart.Add(oWatcher);

            // start watchers
            m_objWatcher = new VelvonoCore.RFileSystemWatcher(WatcherToStart);
            m_objWatcher.StartWatchAll();

            // Called directly rather than with ?.Invoke, so this overload needs a WriteToLog that
            // is not null.
            m_funcWriteToLog("MultiPortAPI", "ctor", 0, 0, "Start Multi API", 0, false, false, "", false, true, true);
        }

        #endregion //Construction

        #region  Methods

        /// <summary>
        /// Sends a binary request and waits for the answer. byteArr is the payload for
        /// TransmitMessage requests and also the buffer that the response bytes are copied back
        /// into.
        /// </summary>
        public async Task<ResultMessage> execMessage(MessageType msgType, byte[] byteArr, int controllerID, int msgCommand, int msgSize, int Offset, int CommandVersion)
        {
            ResultMessage res;
           
            // This must come first, because it builds m_strFileName and clears the ready flag that
            // the loop below tests.
            res = CreateRequestFile(msgType, byteArr, controllerID, msgCommand, msgSize, Offset, CommandVersion);
            // Example: 100 bytes at a configured 9600 baud with device delay 1 gives 2739 ms per
            // wait.
            m_intWaitTimeForResponse = SetRequestTimeOut(msgSize);
            string ResponseLocation = m_strVelvonoNetFolderLocationResponse ;
            string CompleteLocation = m_strVelvonoNetFolderLocationComplete;
            string CompleteFile = m_strFileName + ".complete";
            string ResponseFile = m_strFileName + ".resp";

            // If the request file could not be written, the method waits for nothing and returns
            // the creation error.
            if (res.result.eResultType == resultType.Error)
                return res;

            // A count of 0 or less skips the loop. With exactly 0 the timeout error below is set;
            // with a negative count the result is returned as created, with isComplete false.
            int NumberOfRetrays = m_intNumberOfRetrays;

            try
            {
                res.isComplete = false;
               // Each pass finds the marker already present, finds an error file, or waits one
               // timeout for the marker.
               while (NumberOfRetrays > 0 && !m_boolIsReadyResponse)
                {
                    if (File.Exists(CompleteLocation + CompleteFile))
                        m_boolIsReadyResponse = true;
                    else
                    {
                        // Blocks the calling thread for one second before looking for an error
                        // file, even though the method is async.
                        Thread.Sleep(DEVICE_SAVE_TIME);
                        bool bFileExists = false;
                        // This is a prefix search, so an error file that adds text after the
                        // request name before .err still matches.
                        string[] files = Directory.GetFiles(m_strVelvonoNetFolderLocationDumpt, m_strFileName + "*.err", SearchOption.TopDirectoryOnly);
                        if (files.Length != 0)
                        {
                            bFileExists = true;
                            // The request name is replaced by the full name of the error file,
                            // extension included, which GetErrCodeFromFileName then parses.
                            m_strFileName = Path.GetFileName(files[0].ToString());
                        }

                        if (!m_boolIsReadyResponse & bFileExists)
                        {
                            // Example: for a name ending in ERR17.err, the text between ERR and
                            // .err gives the error code 17.
                            string strErr = GetErrCodeFromFileName(m_strFileName);
                            // Pointing the response location and file at the error file makes the
                            // cleanup below delete the .err file instead of a .resp file.
                            ResponseLocation = m_strVelvonoNetFolderLocationDumpt;
                            ResponseFile  = m_strFileName;
                            res.result.eResultType = resultType.Error;
                            res.result.sErrDescription = strErr;
                            res.result.sFreeText = $"Error file received from controller: {{{ResponseLocation}{ResponseFile}}}.";
                            m_boolIsReadyResponse = true;
                        }
                        else
                        {
                            // Waits up to one computed timeout for the marker; IsFileReady tells
                            // whether it appeared.
                            await m_objWatcher.WaitForFile(CompleteLocation, CompleteFile, Convert.ToInt32(m_intWaitTimeForResponse));
                            m_boolIsReadyResponse = m_objWatcher.IsFileReady;
                        }
                    }
                    // Decremented on every pass, including the pass that found the file.
                    NumberOfRetrays --;
                }

                if (m_boolIsReadyResponse)
                {

                    // Only the success path reads data; an error file is deleted but never read.
                    if (res.result.eResultType == resultType.Success)
                    {
                        // The data comes from the .resp file in the response folder; the .complete
                        // marker only signals that the data is ready.
                        ReadResponseFile(ResponseLocation, ResponseFile, ref res);

                        if (byteArr != null && res.result.eResultType == resultType.Success)
                        {
                            // Copies whichever length is shorter. A 300-byte response into a
                            // 256-byte buffer copies 256 bytes and drops the rest; a shorter
                            // response leaves the tail of byteArr untouched.
                            if (res.ByteArr.Length > byteArr.Length)
                                Array.Copy(res.ByteArr, byteArr, byteArr.Length);
                            else
                                Array.Copy(res.ByteArr, byteArr, res.ByteArr.Length);
                        }
                        // This overrides the isComplete that ReadResponseFile set, so it is true
                        // only when every step succeeded.
                        res.isComplete = res.result.eResultType == resultType.Success;
                    }
                    // Both files are removed after reading. In the error-file case the response
                    // pair points at the .err file, while the marker name still comes from the
                    // original request name.
                    Tools.File_DeleteOne(ResponseLocation, ResponseFile);
                    Tools.File_DeleteOne(CompleteLocation, CompleteFile);
                }
                else
                {
                    // When the passes run out without a file, the result becomes an error with the
                    // description 119.
                    if (!m_boolIsReadyResponse && NumberOfRetrays == 0)
                    {
                        res.result.eResultType = resultType.Error;
                        res.result.sErrDescription = $"119";
                        res.result.sFreeText = $"Error while waiting To Result File: {{{m_strVelvonoNetFolderLocationResponse}{m_strFileName}.resp}}.";
                    }
                }
                return res;
               
            }
            catch (Exception )
            {
                // Whoa. What happened.
                res.result.eResultType = resultType.Error;
                // Any exception while polling, reading or deleting ends up here with code 112; the
                // exception text is discarded.
                res.result.sErrDescription = "112";
                res.result.sFreeText = $"Error while waiting To Result File: {{{m_strVelvonoNetFolderLocationResponse}{m_strFileName}.resp}}.";
                return res;
            }
        }

        /// <summary>
        /// Synchronous XML counterpart: it blocks on the watcher with Wait() and treats the .resp
        /// file itself as the ready signal, with no .complete marker.
        /// </summary>
        public ResultMessage execMessage(QueryType msgType, XElement xData, int controllerID, int RoomNumber, int msgCommand, string msgName, int msgSize, int Offset, int CommandVersion)
        {
            ResultMessage res;

            // RoomNumber and msgName only reach the request XML and the GUID tag; they do not
            // change how the answer is found.
            res = CreateRequestFile(msgType, xData, controllerID, RoomNumber, msgCommand, msgName, msgSize, Offset, CommandVersion);
            m_intWaitTimeForResponse = SetRequestTimeOut(msgSize);
            string ResponseLocation = m_strVelvonoNetFolderLocationResponse;
            string ResponseFile = m_strFileName + ".resp";

            if (res.result.eResultType == resultType.Error)
                return res;

            int NumberOfRetrays = m_intNumberOfRetrays;

            m_funcWriteToLog?.Invoke("MultiPortAPI", "execMessage", 0, 0, $"request file: {ResponseFile}  NumberOfRetrays:{NumberOfRetrays}  m_intWaitTimeForResponse:{m_intWaitTimeForResponse.ToString()}", 0, false, false, "", false, false, true);
            try
            {
                res.isComplete = false;
                
                // Each pass checks for the response, otherwise waits one timeout for it, and then
                // checks for an error file.
                while (NumberOfRetrays > 0 && !m_boolIsReadyResponse)
                {

                    m_funcWriteToLog?.Invoke("MultiPortAPI", "execMessage", 0, 0, $"NumberOfRetrays: {NumberOfRetrays}  m_boolIsReadyResponse:{m_boolIsReadyResponse.ToString()}", 0, false, false, "", false, false, true);
                    if (File.Exists(ResponseLocation + ResponseFile))
                    {
                        m_funcWriteToLog?.Invoke("MultiPortAPI", "execMessage", 0, 0, $"Response file found, NumberOfRetrays: {NumberOfRetrays}  m_boolIsReadyResponse:{m_boolIsReadyResponse.ToString()}", 0, false, false, "", false, false, true);
                        m_boolIsReadyResponse = true;
                    }
                    else
                    {
                        // Wait for response file.
                        m_objWatcher.WaitForFile(ResponseLocation, ResponseFile, Convert.ToInt32(m_intWaitTimeForResponse)).Wait();
                        m_funcWriteToLog?.Invoke("MultiPortAPI", "execMessage", 0, 0, $"Response file found, NumberOfRetrays: {NumberOfRetrays}  m_boolIsReadyResponse:{m_boolIsReadyResponse.ToString()}", 0, false, false, "", false, false, true);
                        m_boolIsReadyResponse = m_objWatcher.IsFileReady;
                    }

                    // Checked after every pass that did not produce a response; unlike the byte
                    // path, only the exact request name plus .err is accepted.
                    if (!m_boolIsReadyResponse && File.Exists(m_strVelvonoNetFolderLocationDumpt + m_strFileName + ".err"))
                    {
                        ResponseLocation = m_strVelvonoNetFolderLocationDumpt;
                        ResponseFile = m_strFileName + ".err";
                        res.result.eResultType = resultType.Error;
                        res.result.sErrDescription = "Controller return an error";
                        res.result.sFreeText = $"Error file received from controller: {{{ResponseLocation}{ResponseFile}}}.";
                        m_boolIsReadyResponse = true;
                    }

                    // Decremented on every pass, so there are at most m_intNumberOfRetrays waits.
                    NumberOfRetrays--;
                }

                if (m_boolIsReadyResponse)
                {

                    // This also runs for the error file, so an error file is loaded as XML too;
                    // its content can end up in res.xData while the result stays Error.
                    ReadXMLResponseFile(ResponseLocation, ResponseFile, ref res);


                    // Promotes the result to Success only when XML was loaded and no error was
                    // recorded; otherwise the result type stays as it was.
                    if (res.xData != null && res.result.eResultType != resultType.Error)
                    {
                        res.result.eResultType = VelvonoCore.resultType.Success;
                    }

                    // Only the response (or error) file is deleted; this path creates no marker
                    // file to remove.
                    Tools.File_DeleteOne(ResponseLocation, ResponseFile);

                    // Set once any file was found, whatever the result type, unlike the byte path.
                    res.isComplete = true;
                }
                else
                {
                    if (!m_boolIsReadyResponse && NumberOfRetrays == 0)
                    {
                        res.result.eResultType = resultType.Error;
                        res.result.sErrDescription = $"Time out waiting for response";
                        res.result.sFreeText = $"Error while waiting To Result File: {{{m_strVelvonoNetFolderLocationResponse}{m_strFileName}.resp}}.";
                    }
                }
                return res;

            }
            catch (Exception e)
            {
                // Whoa. What happened.
                res.result.eResultType = resultType.Error;
                // Here the full exception text is kept as the description, unlike the byte path's
                // fixed code.
                res.result.sErrDescription = e.ToString();
                res.result.sFreeText = $"Error while waiting To Result File: {{{m_strVelvonoNetFolderLocationResponse}{m_strFileName}.resp}}.";
                return res;
            }
        }
        #endregion

        #region Privates

        /// <summary>
        /// Builds the request name and writes the .req file that the other side picks up. Returns
        /// the write result and, as side effects, sets the shared name and clears the ready flag.
        /// </summary>
        private ResultMessage CreateRequestFile(MessageType msgType, byte[] byteArr, int controllerID, int msgCommand, int msgSize, int Offset, int CommandVersion)
            {
                ResultMessage res = new ResultMessage();

                ulong command = (ulong)msgCommand;
                ulong version = (ulong)CommandVersion;
                // Command goes in from bit 24 and version from bit 16. Example: command 5, version
                // 2 gives 5<<24 = 83886080 and 2<<16 = 131072, which OR to 84017152.
                ulong Cmd_Vrs = (command << 24) | (version << 16);
                m_intMsgSize = msgSize;

                // Cleared before anything can fail, so a true left over from the previous request
                // cannot end the next wait loop at once.
                m_boolIsReadyResponse = false;

                // The resulting name before the replace has the form
                // RNBL$<guid>{cmd:5}{ver:2}$<type>$<controller>$84017152$<offset>$<size>.
                m_strGd = Guid.NewGuid().ToString() + "{cmd:"+ command +"}{ver:"+ version + "}";
                m_strFileName = "";
                m_strFileName += "RNBL";
                // Append GUID
                m_strFileName += "$" + m_strGd.ToString();
                // Append msg type. 
                m_strFileName += "$" + msgType.Value;
                // Append controllerID.
                m_strFileName += "$" + controllerID.ToString();
                // Append Command
                m_strFileName += "$" + Cmd_Vrs.ToString();
                // Append Offset
                m_strFileName += "$" + Offset.ToString();
                //Append size
                m_strFileName += "$" + msgSize.ToString();

                // Turns the colons from the cmd/ver tags into underscores; the .req file and the
                // answer lookups use this same replaced name, so both sides agree.
                m_strFileName = m_strFileName.Replace(":", "_");

                try
                {
                    // Only TransmitMessage writes the payload bytes; every other type writes an
                    // empty .req file whose name alone carries the request.
                    if (msgType.Value == MessageType.TransmitMessage.Value)
                        res.result = Tools.File_CreateFromByteArray(m_strVelvonoNetFolderLocationRequest, (m_strFileName + ".req"), byteArr, Tools.eYesNo.Yes, "");
                    else
                        res.result = Tools.File_AppendText(m_strVelvonoNetFolderLocationRequest, m_strFileName + ".req", "", Tools.eYesNo.No, eYesNo.Yes, "");
                }
                catch (Exception e)
                {
                    // The exception is turned into an Error result, so execMessage returns at once
                    // without waiting.
                    res.result.eResultType = VelvonoCore.resultType.Error;
                    res.result.sErrDescription = e.ToString (); ;
                    res.result.sFreeText = $"Failed Creating The File: {{{m_strFileName}.req}}.";
                }

                return res;

            }

        /// <summary>
        /// XML variant: wraps the request fields in XML built by GWCommAPI and saves it as the .req
        /// file; it sets the same shared name and flag as the byte variant.
        /// </summary>
        private ResultMessage CreateRequestFile(QueryType msgType, XElement Request, int controllerID, int RoomNumber, int msgCommand, string msgName, int msgSize, int Offset, int CommandVersion)
        {
            ResultMessage res = new ResultMessage();

            ulong command = (ulong)msgCommand;
            ulong version = (ulong)CommandVersion;
            ulong Cmd_Vrs = (command << 24) | (version << 16);
            m_intMsgSize = msgSize;

            m_boolIsReadyResponse = false;

            // The tags use underscores instead of colons and add the room number.
            m_strGd = Guid.NewGuid().ToString() + "{cmd_" + command +"}{ver_"+ version + "}{room_"+ RoomNumber +"}";
            m_strFileName = "";
            m_strFileName += "RNBL";

            // Append GUID
            m_strFileName += "$" + m_strGd;

            // Append msg type. 
            m_strFileName += "$" + msgType.Value;

            // Append controllerID.
            m_strFileName += "$" + controllerID;

            // Append Command
            m_strFileName += "$" + Cmd_Vrs;

            // Append Offset
            m_strFileName += "$" + Offset;

            //Append size
            m_strFileName += "$" + msgSize;

            try
            {
                GatewayCommObjects.eRequestType reqType = eRequestType.None;
                XElement reqObj = null;

                // Set with non-null, non-empty XML becomes SetValues carrying that XML; Set
                // without data stays None with no payload; any other type becomes GetValues.
                if (msgType.Value == QueryType.Set.Value)
                {
                    if (Request != null && !Request.IsEmpty)
                    {
                        reqType = eRequestType.SetValues;
                        reqObj = Request;
                    }
                }
                else 
                {
                    reqType = eRequestType.GetValues;
                }

                GWCommAPI gwCommAPI = new GWCommAPI();
                // Every numeric field is passed as a string.
                clsRequestData requestData = new clsRequestData(reqType, msgType.Value, controllerID.ToString(),RoomNumber.ToString(),msgCommand.ToString(),msgName,msgSize.ToString(),Offset.ToString(), CommandVersion.ToString(), reqObj);
                XElement msg = gwCommAPI.CreateRequest(requestData);
                // Colons are replaced only in the name written to disk; the stored m_strFileName
                // is used unchanged when looking for the response.
                res.result = Tools.SaveObjectAsXMLFile(m_strVelvonoNetFolderLocationRequest, m_strFileName.Replace(":", "_") + ".req", msg);
             }
                catch (Exception e)
                {
                res.result.eResultType = VelvonoCore.resultType.Error;
                    res.result.sErrDescription = e.ToString(); ;
                    res.result.sFreeText = $"Failed Creating The File: {{{m_strFileName}.req}}.";
                }

                return res;

            }


        /// <summary>
        /// Reads the whole response file into res.ByteArr; on failure it copies the helper's result
        /// fields into res instead of throwing.
        /// </summary>
        private void ReadResponseFile(string ResponseLocation, string ResponseFile, ref ResultMessage res)
        {

            byte[] byteArrNetFile = new byte[0];


            //Extract Byte Array From Response File.
            try
            {
                clsResult lclRes = Tools.File_ReadBinaryFile(ResponseLocation, ResponseFile, ref byteArrNetFile);

                if (lclRes.eResultType == resultType.Success)
                {
                    res.ByteArr = byteArrNetFile;
                    res.isComplete = true;
                }
                else
                {
                    res.result.eResultType = lclRes.eResultType;
                    res.result.sErrDescription = lclRes.sErrDescription;
                    res.result.sFreeText = lclRes.sFreeText;
                }

            }
            catch (Exception e)
            {
                res.result.eResultType = resultType.Error;
                res.result.sErrDescription = e.ToString(); ;
                res.result.sFreeText = $"Error while reading Response File: {{{ResponseFile}}}.";
            }

        }
        /// <summary>
        /// Loads the response file as XML into res.xData; load failures and copy failures are both
        /// recorded in res.result.
        /// </summary>
        private void ReadXMLResponseFile(string ResponseLocation, string ResponseFile, ref ResultMessage res)
        {
            XElement temp = new XElement("XMLResponse");

            //Extract XML From Response File.
            try
            {
                clsResult lclRes = Tools.LoadXMLFileToObject<XElement>(ResponseLocation, ResponseFile, ref temp);

                if (lclRes.eResultType == resultType.Success)
                {
                    try
                    {
                        // The XElement copy constructor makes a deep copy, so res.xData shares no
                        // nodes with the loaded element.
                        res.xData = new XElement(temp);
                        res.isComplete = true;

                    }
                    catch (Exception e)
                    {
                        res.xData = null;
                        res.isComplete = false;
                        res.result.eResultType = resultType.Error;
                        res.result.sErrDescription = e.ToString();
                        res.result.sFreeText = $" Failed to parse XML result file: {{{ResponseFile}}}";
                    }
                }
                else
                {
                    res.result.eResultType = lclRes.eResultType;
                    res.result.sErrDescription = lclRes.sErrDescription;
                    res.result.sFreeText = lclRes.sFreeText;
                }

            }
            catch (Exception e)
            {
                res.result.eResultType = resultType.Error;
                res.result.sErrDescription = e.ToString(); ;
                res.result.sFreeText = $"Error while reading Response File: {{{ResponseFile}}}.";
            }

        }

        /// <summary>
        /// Total wait in ms: transfer time at the configured rate, fixed process, hold and parse
        /// terms, transfer time again at 9600, and the device and extra delays. For 100 bytes at
        /// 9600, device delay 1 and extra 0: 104+500+30+104+500+1+0+1500 = 2739.
        /// </summary>
        private int SetRequestTimeOut(int SizeOfMessage)
        {
            int temporaryTime = 0;
            
            temporaryTime = DataTerminalTimeout(m_intBaudrate, SizeOfMessage);
           
            temporaryTime += DEVICE_PROCESS_TIME;         // Time for UDP to handle.
            
            temporaryTime += DATA_HOLD_TIME;
          
            temporaryTime += DataTerminalTimeout(DEVICE_BAUD_RATE, SizeOfMessage);

            temporaryTime += BUSY_HOLD_TIME;

            temporaryTime += m_intDeviceDelayTime + m_intTableDelay;

            temporaryTime += WAIT_FOR_PARSI;

            // The extra delay applies to one request only.
            m_intTableDelay = 0;

            return temporaryTime;
        }
        private int DataTerminalTimeout(int BaudRate, int DataSize)
        {
            int temporaryTime = 0;
            // Ten bit times per byte, in ms, with integer division: 100 bytes at 9600 baud gives
            // 1000000 / 9600 = 104. BaudRate must not be zero, and DataSize*10000 overflows int
            // above 214748 bytes.
            temporaryTime = (DataSize * 10) * DEVICE_SAVE_TIME / BaudRate;
            return temporaryTime;
        }
        private string GetErrCodeFromFileName(string fileName)
        {
            try
            {
                // Captures what lies between ERR and the last .err, where the dot matches any
                // character; if nothing matches, Groups[1] is empty and the method returns an
                // empty string.
                Regex rgx = new Regex("ERR(.*).err");
                Match ErrCode = rgx.Match(fileName);
                return ErrCode.Groups[1].ToString();


            }
            catch (Exception)
            {
                throw;
            }
        }
        #endregion
    }

    /// <summary>
    /// Static log helpers. LogFolder is a public static that has to be set before either method is
    /// called.
    /// </summary>
    internal static class GlobalUtils
    {
        private const string LOGGER_FILE_NAME = "RNComPortAddpter.log";
        private static string m_strLoggerFile = "";
        public static string  LogFolder;
        
        public static void WriteToLog(string LogLine)
        {
            // m_strLoggerFile only records the last path written; the actual append goes through
            // File_AppendText with the folder and name passed separately.
            m_strLoggerFile = LogFolder + LOGGER_FILE_NAME;
            Tools.File_AppendText(LogFolder, LOGGER_FILE_NAME, LogLine, Tools.eYesNo.No, eYesNo.Yes, "");
        }

        public static void WriteErrorToLog(string LogFile, string LogLine)
        {
            // Same as WriteToLog, except that the caller supplies the file name inside LogFolder.
            m_strLoggerFile = LogFolder + LogFile;
            Tools.File_AppendText(LogFolder, LogFile, LogLine, Tools.eYesNo.No, eYesNo.Yes,"");
        }

    }
}
