/*
 * Connects callers to a gateway that is reached through files: each request is written as a .req
 * XML file to the parser inbox, and answers arrive as XML files in a complete or a dumped folder,
 * both watched from the constructor on. Public async methods register a callback keyed by request
 * id, add the request to a ConcurrentRequestQueue, and await that callback with a timeout that
 * grows with the number of requests already sent. The file-created handler matches an answer file
 * to its sent request and routes it to the complete or dumped handler, which fires the callback.
 * It then releases the request and writes the next one the queue offers. The queue's status event
 * can also trigger a write, so sending is driven both by new requests and by finished ones.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Base.Extensions;
using Element.Common.Delegates;
using Element.Common.Interfaces;
using Element.Common.Models;
using Element.RNBLNext.Extensions;
using Element.RNBLNext.Models;

namespace Element.RNBLNext.Services
{
    public class HalService : IHalService
    {
        /// <summary>
        /// Callbacks waiting for a get or command-action answer, keyed by request id. An entry
        /// exists only between the Add in a Send...Async method and the TryRemove in its finally
        /// block, so an answer whose id has no entry fires nothing.
        /// </summary>
        private readonly Dictionary<string, GetRequestCallback> _GetCallbacks = new Dictionary<string, GetRequestCallback>();
        /// <summary>
        /// Same as _GetCallbacks but for set requests; only the SET branches of the two handlers
        /// look here.
        /// </summary>
        private readonly Dictionary<string, SetRequestCallback> _SetCallbacks = new Dictionary<string, SetRequestCallback>();
        private readonly IFileSystemService _FileSystemService;
        private readonly IConfigurationService _ConfigurationService;
        private readonly IRnblLoggerService _Logger;

        /// <summary>
        /// Random token made once per instance from the base64 of a new Guid's 16 bytes; every
        /// virtual table request from this instance sends this same token.
        /// </summary>
        public string VirtualTableTokenId;
        /// <summary>
        /// One token per house number for virtual table rooms requests, created on first use in
        /// SendVirtualTableRoomsAsync and reused by later calls for that house.
        /// </summary>
        public Dictionary<int, string> VirtualTableRoomTokenIdList = new Dictionary<int, string>();

        /// <summary>
        /// Holds waiting and sent requests; this class adds to it, asks it for the next request to
        /// write, and releases sent ones either by request object or by id and house number.
        /// </summary>
        private readonly ConcurrentRequestQueue _Queue;
        /// <summary>
        /// Base timeout in milliseconds from the RnblQueueTimeout setting; GetRequestTimeOut scales
        /// it by the number of sent requests.
        /// </summary>
        private readonly int _MsTimeout;
        /// <summary>
        /// This name and MIN_MAX_LEVELS_SET are the table names whose successful set is followed by
        /// a get of the same table in HandelRequestComplete.
        /// </summary>
        private const string TIMERS_SET = "TimersSet";
        private const string MIN_MAX_LEVELS_SET = "MinMaxLevelsSet";
        public event EventHandler<QueueStatus> QueueStatusEvent;
        public event OnSystemNotificationEventHandler OnSystemNotification;

        public List<CommandItem> Commands { get; }
        public Dictionary<string, List<CommandItem>> ControllersCommands { get; }
        public List<string> CommandNames { get; }
        public Dictionary<string, List<string>> ControllersCommandNames { get; }

        public HalService(IFileSystemService fileSystemService, IMetaDataService mdtService, IConsoleService consoleService, IConfigurationService configurationService, IRnblLoggerService logger)
        {
            _FileSystemService = fileSystemService;
            _ConfigurationService = configurationService;
            _Logger = logger;
            var maxPackSize = (int)_ConfigurationService.MaxRequestPack;
            ControllersCommands = new Dictionary<string, List<CommandItem>>();
            ControllersCommandNames = new Dictionary<string, List<string>>();

            //Start Watching Request folder
            _Queue = new ConcurrentRequestQueue(consoleService, _Logger, maxPackSize);
            _Queue.QueueStatusEvent += _Queue_QueueStatusEvent;
            // Both answer folders are watched before the handler is attached; the handler tells
            // them apart by e.FolderType.
            _FileSystemService.StartWatchFolder(_ConfigurationService.ParserCompletePath);
            _FileSystemService.StartWatchFolder(_ConfigurationService.ParserDumptedPath);
            _FileSystemService.FileCreated += _FileSystemService_FileCreated;
            foreach (var metaDataList in mdtService.MetaDataList)
            {
                // Each pass overwrites Commands and CommandNames, so after the loop they hold the
                // lists of the last metadata entry enumerated, and stay null if there is none. The
                // per-controller lists are kept under each key in the two dictionaries.
                Commands = metaDataList.Value.Values
                    .Select(t => new CommandItem(t.Name, t.CommandID)).ToList();
                // Names are compared in lower case, so dashboard, virtualtable, virtualtablerooms
                // and cachesignature are left out in any casing; Commands still contains them.
                CommandNames = Commands.Select(c => c.Name).Where(c => !c.ToLower().Equals("dashboard") && !c.ToLower().Equals("virtualtable") && !c.ToLower().Equals("virtualtablerooms") && !c.ToLower().Equals("cachesignature")).ToList();
                ControllersCommands.Add(metaDataList.Key, Commands);
                ControllersCommandNames.Add(metaDataList.Key, CommandNames);
            }

            //Rnbl Queue settings
            _MsTimeout = (int)_ConfigurationService.RnblQueueTimeout;
            VirtualTableTokenId = Convert.ToBase64String(Guid.NewGuid().ToByteArray());
        }

        /// <summary>
        /// Forwards queue status to this class's subscribers with this service as sender; when the
        /// status asks for a fetch, one more request is written out first.
        /// </summary>
        private void _Queue_QueueStatusEvent(object sender, QueueStatus e)
        {
            if (e.RequiresFetch) TransmitNextAvailable();
            QueueStatusEvent?.Invoke(this, e);
        }

        /// <summary>
        /// Runs for each file created in a watched folder. The file name with the request prefix
        /// removed is looked up as a sent request, and a file with no match is ignored. The finally
        /// block deletes every created file, including unmatched ones and ones whose handling
        /// failed.
        /// </summary>
        private void _FileSystemService_FileCreated(object sender, FileCreatedEventArgs e)
        {
            try
            {
                var request = _Queue.GetSentRequest(e.FileName.Replace(_ConfigurationService.RequestPrefixx, ""));
                if (request == null) return;
                // A late answer is only logged; no callback runs, so the waiting caller ends
                // through its own timeout.
                bool to = request.TimeStamp.IsTimeOutSent(DateTime.Now.Ticks);
                if (to)
                {
                    _Logger.Warn("File " + e.FileName + " TimeOut");
                }
                else
                {
                    // Handler errors are caught here so that the request is still released and the
                    // next one written below.
                    try
                    {
                        switch (e.FolderType)
                        {
                            case ParserFolderType.CompleteXmlFolder:
                                HandelRequestComplete(e, request);
                                break;
                            case ParserFolderType.DumptedXmlFolder:
                                HandelRequestDumped(e, request);
                                break;
                        }
                    }
                    catch (Exception ex)
                    {
                        _Logger.Error(ex.Message);
                    }
                }
                // Freeing the sent slot before TransmitNextAvailable lets the queue hand out a
                // waiting request. In the SET follow-up case, HandelRequestComplete is async void,
                // so these lines run once it reaches its await.
                _Queue.ReleaseSentRequest(request);
                TransmitNextAvailable();
            }
            catch (Exception ex)
            {
                _Logger.Error(ex.Message);
            }
            finally
            {
                _FileSystemService.DeleteFile(e.FullPath);
            }
        }

        /// <summary>
        /// Handles an answer from the dumped folder. The query type comes from the sent request,
        /// not from the file. Callers get no table and a failed flag together with the GwResult
        /// read from the dumped XML, and other query types are ignored.
        /// </summary>
        private void HandelRequestDumped(FileCreatedEventArgs e, Request request)
        {
            var xRes = _FileSystemService.LoadXml(e.FullPath);
            var halRes = new DumpedHalResponse(xRes);
            switch (request.QueryType.ToUpper())
            {
                case "GET":
                case "COMMAND_ACTION":
                    {
                        _Logger.Info($"Get Dumpted Command: {request.CommandName}");
                        _Logger.Info($"Get Dumpted HAL Data: House: {request.HouseNumber}.{request.RoomNumber} ");

                        _Logger.Info($"Get Dumpted HAL Data: XML: {xRes}");
                        if (_GetCallbacks.ContainsKey(request.RequestID))
                            _GetCallbacks[request.RequestID].Invoke(new GetResponseEventArgs(request.RequestID, null, false, false, halRes.GwResult));
                    }
                    break;
                case "SET":
                    {
                        _Logger.Info($"Set Dumpted Command: {request.CommandName}");
                        _Logger.Info($"Set Dumpted HAL Data: House: {request.HouseNumber}.{request.RoomNumber} ");
                        if (_SetCallbacks.ContainsKey(request.RequestID))
                            _SetCallbacks[request.RequestID].Invoke(new SetResponseEventArgs(request.RequestID, false, halRes.GwResult));
                    }
                    break;
            }

        }

        private delegate void GetRequestCallback(GetResponseEventArgs args);

        private delegate void SetRequestCallback(SetResponseEventArgs args);

        /// <summary>
        /// Handles an answer from the complete folder, taking the query type from the response
        /// table. An empty row set still counts as success but is reported with no table and the
        /// fourth flag set, while a non-empty one hands the whole table to the callback with
        /// succeeded true. Being async void, its own catch is the only place its exceptions are
        /// handled.
        /// </summary>
        private async void HandelRequestComplete(FileCreatedEventArgs e, Request request)
        {
            try
            {
                _Logger.Info($"File {e.FileName} Recived on HAL");
                _Logger.Info("Loading XML...");
                var xRes = _FileSystemService.LoadXml(e.FullPath);
                _Logger.Info("XML loaded!");
                var halRes = new HalResponseTable(xRes);

                switch (halRes.QueryType.ToUpper())
                {
                    case "GET":
                    case "COMMAND_ACTION":
                        {
                            _Logger.Info($"Got Command: {request.CommandName}");
                            _Logger.Info($"Got HAL Data: House: {halRes.HouseNumber} Room: {halRes.RoomNumber} Name: {halRes.Name} ");

                            if (_GetCallbacks.ContainsKey(request.RequestID))
                            {
                                if (halRes.Rows.Count == 0)
                                {
                                    // Only this branch guards the callback call itself; an
                                    // exception from the other callback calls goes to the outer
                                    // catch of this method.
                                    try
                                    {
                                        _GetCallbacks[request.RequestID].Invoke(new GetResponseEventArgs(request.RequestID, null, false, true, GwResult.SUCCESS));
                                    }
                                    catch (Exception ex)
                                    {
                                        _Logger.Error(ex.Message);
                                    }
                                }
                                else
                                {
                                    _GetCallbacks[request.RequestID].Invoke(new GetResponseEventArgs(request.RequestID, halRes, true, false, GwResult.SUCCESS));
                                }
                            }
                        }
                        break;
                    case "SET":
                        {
                            // The set callback fires before any follow-up get, so the set caller
                            // is released first.
                            if (_SetCallbacks.ContainsKey(request.RequestID))
                                _SetCallbacks[request.RequestID].Invoke(new SetResponseEventArgs(request.RequestID, true, GwResult.SUCCESS));
                            // After a successful MinMaxLevelsSet or TimersSet, the same table is
                            // requested again for the same house and room under a fresh Guid id;
                            // the awaited result is not used here.
                            switch (halRes.Name)
                            {
                                case MIN_MAX_LEVELS_SET:
                                    await SendGetCommandAsync(Guid.NewGuid().ToString(), MIN_MAX_LEVELS_SET, request.HouseNumber, request.RoomNumber);
                                    break;
                                case TIMERS_SET:
                                    await SendGetCommandAsync(Guid.NewGuid().ToString(), TIMERS_SET, request.HouseNumber, request.RoomNumber);
                                    break;

                            }
                        }
                        break;
                }
                xRes = null;
                halRes = null;
            }
            catch (Exception ex)
            {
                _Logger.Error(ex.ToString());
            }
        }

        /// <summary>
        /// Writes the request as XML to the parser inbox under the request prefix, the id and .req,
        /// so id 42 with prefix P gives P42.req. A null request means the queue had nothing ready,
        /// and nothing is written.
        /// </summary>
        private void Transmit(Request request)
        {
            if (request == null) return;
            var f = Path.Combine(_ConfigurationService.ParserInboxPath, _ConfigurationService.RequestPrefixx + request.RequestID + ".req");
            var xml = request.ToXml().ToString();
            _FileSystemService.WriteFile(f, xml);
        }

        /// <summary>
        /// Adds to the queue, then writes whatever GetNextAvailable returns, which need not be this
        /// request.
        /// </summary>
        private void Enqueue(Request request)
        {
            _Queue.Add(request);
            _Logger.Info($"request {request.CommandName} request type: {request.QueryType} Initiated By user {!(request.IsChached)}");
            TransmitNextAvailable();
        }

        private void TransmitNextAvailable()
        {
            Transmit(_Queue.GetNextAvailable());
        }

        /// <summary>
        /// The timeout in ms grows with the number of sent requests still awaiting an answer: 0 or
        /// 1 gives the base value and more multiplies it, so a 5000 ms base with 3 sent gives
        /// 15000. If the queue is not created yet, the count defaults to 1.
        /// </summary>
        private int GetRequestTimeOut()
        {
            var numberOfActiveReq = _Queue?.NumSentRequests ?? 1;
            if (numberOfActiveReq == 0 || numberOfActiveReq == 1) return _MsTimeout;
            else
                return _MsTimeout * numberOfActiveReq;
        }

        /// <summary>
        /// These one-line wrappers fix the command name sent to the gateway; virtual table and
        /// virtual table rooms always go with room 0 and isCached false.
        /// </summary>
        private void SendDashboard(string requestId, int houseNumber, int roomNumber, string tokenId = "", bool isCached = false) => SendGetCommand(requestId, "DashBoard", houseNumber, tokenId, isCached, roomNumber);

        private void SendCacheSignature(string requestId, int houseNumber, string tokenId = "", int roomNumber = 0) => SendGetCommand(requestId, "CacheSignature", houseNumber, tokenId, false, roomNumber);

        private void SendVirtualTable(string requestId, int houseNumber, string tokenId) => SendGetCommand(requestId, "VirtualTable", houseNumber, tokenId, false, 0);

        private void SendVirtualTableRooms(string requestId, int houseNumber, string tokenID) => SendGetCommand(requestId, "VirtualTableRooms", houseNumber, tokenID, false, 0);

        private void SendActiveAlarms(string requestId, int houseNumber, int roomNumber) => SendGetCommand(requestId, "ActiveAlarms", houseNumber, "", false, roomNumber);
        private void SendNetVersion(string requestId, int houseNumber, int roomNumber) => SendGetCommand(requestId, "NetVersion", houseNumber, "", false, roomNumber);

        /// <summary>
        /// Builds a get request with a timestamp whose two values both come from GetRequestTimeOut
        /// at this moment, then queues it. The defaults give an empty token, a non-cached request
        /// and room 0.
        /// </summary>
        private void SendGetCommand(string requestId, string name, int houseNumber, string tokenId = "", bool isCached = false, int roomNumber = 0)
        {
            var expTime = GetRequestTimeOut();
            var sntTime = GetRequestTimeOut();
            var ts = new Timestamp(expTime, sntTime);
            var r = new GetRequest
            {
                IsChached = isCached,
                RequestID = requestId,
                CommandName = name,
                HouseNumber = houseNumber,
                RoomNumber = roomNumber,
                TokenID = tokenId,
                TimeStamp = ts
            };
            Enqueue(r);
        }

        /// <summary>
        /// Like SendGetCommand, but the command name is the table's name and the table travels with
        /// the request. Errors while building or queuing are only logged here, and the awaiting
        /// caller then relies on its timeout.
        /// </summary>
        private void SendSetCommand(string requestId, int houseNumber, int roomNumber, HalTable table, string tokenId = "")
        {
            try
            {
                var expTime = GetRequestTimeOut();
                var sntTime = GetRequestTimeOut();
                var ts = new Timestamp(expTime, sntTime);
                var r = new SetRequest
                {
                    RequestID = requestId,
                    CommandName = table.Name,
                    HouseNumber = houseNumber,
                    RoomNumber = roomNumber,
                    TokenID = tokenId,
                    TimeStamp = ts,
                    Table = table
                };
                Enqueue(r);
            }
            catch (Exception ex)
            {
                _Logger.Error(ex.Message);
            }
        }

        /// <summary>
        /// The async senders share this pattern: register a callback that completes a
        /// TaskCompletionSource, queue the request, and await it with GetRequestTimeOut. A
        /// duplicate id makes Add throw before anything is sent, and TrySetResult keeps only the
        /// first answer. On timeout the sent request is released and null is returned; the finally
        /// removes the callback.
        /// </summary>
        public async Task<GetResponseEventArgs> SendVirtualTableAsync(string requestId)
        {
            var tcs = new TaskCompletionSource<GetResponseEventArgs>();

            //Callback Delegate
            void RemoteGetCallback(GetResponseEventArgs args)
            {
                tcs.TrySetResult(args);
            }

            //Send Request
            _GetCallbacks.Add(requestId, RemoteGetCallback);
            try
            {
                // The house number is fixed at 1 here, and the same 1 is used when releasing after
                // a timeout.
                SendVirtualTable(requestId, 1, VirtualTableTokenId);
                // The timeout is read after queuing, so it already counts this request if the
                // queue wrote it at once.
                var msTimeOut = GetRequestTimeOut();
                return await tcs.Task.TimeoutAfter(msTimeOut);
            }
            catch (TimeoutException)
            {
                _Logger.Warn($"request virtual table Timeout");
                _Queue.ReleaseSentRequest(requestId, 1);
                return null;
            }
            finally
            {
                _GetCallbacks.TryRemove<string, GetRequestCallback>(requestId);
            }


        }

        public async Task<GetResponseEventArgs> SendVirtualTableRoomsAsync(string requestId, int houseNumber)
        {
            var tcs = new TaskCompletionSource<GetResponseEventArgs>();

            //Callback Delegate
            void RemoteGetCallback(GetResponseEventArgs args)
            {
                tcs.TrySetResult(args);
            }

            //Send Request
            _GetCallbacks.Add(requestId, RemoteGetCallback);
            try
            {
                // ContainsKey followed by Add means the TryGetValue below finds a token whenever
                // this line is passed.
                if (!VirtualTableRoomTokenIdList.ContainsKey(houseNumber))
                {
                    VirtualTableRoomTokenIdList.Add(houseNumber, Convert.ToBase64String(Guid.NewGuid().ToByteArray()));
                }

                if (VirtualTableRoomTokenIdList.TryGetValue(houseNumber, out string virtualTableRoomsToken))
                {
                    SendVirtualTableRooms(requestId, houseNumber, virtualTableRoomsToken);
                }

                var msTimeOut = GetRequestTimeOut();
                return await tcs.Task.TimeoutAfter(msTimeOut);
            }
            catch (TimeoutException)
            {
                _Logger.Warn($"request virtual table rooms Timeout");
                _Queue.ReleaseSentRequest(requestId, houseNumber);
                return null;
            }
            finally
            {
                _GetCallbacks.TryRemove<string, GetRequestCallback>(requestId);

            }

        }


        public async Task<GetResponseEventArgs> SendActiveAlarmsAsync(string requestId, int houseNumber, int roomNumber)
        {
            var tcs = new TaskCompletionSource<GetResponseEventArgs>();

            //Callback Delegate
            void RemoteGetCallback(GetResponseEventArgs args)
            {
                tcs.TrySetResult(args);
            }

            //Send Request
            _GetCallbacks.Add(requestId, RemoteGetCallback);
            try
            {
                SendActiveAlarms(requestId, houseNumber, roomNumber);
                var msTimeOut = GetRequestTimeOut();
                return await tcs.Task.TimeoutAfter(msTimeOut);
            }
            catch (TimeoutException)
            {
                _Logger.Warn("request Active Alarms Timeout");
                _Queue.ReleaseSentRequest(requestId, houseNumber);
                return null;
            }
            finally
            {
                _GetCallbacks.TryRemove<string, GetRequestCallback>(requestId);
            }

        }

        /// <summary>
        /// Makes its own request id, so callers cannot pass one; otherwise it follows
        /// SendVirtualTableAsync.
        /// </summary>
        public async Task<GetResponseEventArgs> SendNetVersionAsync(int houseNumber, int roomNumber)
        {
            var tcs = new TaskCompletionSource<GetResponseEventArgs>();

            //Callback Delegate
            void RemoteGetCallback(GetResponseEventArgs args)
            {
                tcs.TrySetResult(args);
            }

            //Send Request
            var reqId = Guid.NewGuid().ToString();
            _GetCallbacks.Add(reqId, RemoteGetCallback);

            try
            {
                SendNetVersion(reqId, houseNumber, roomNumber);
                var msTimeOut = GetRequestTimeOut();
                return await tcs.Task.TimeoutAfter(msTimeOut);
            }
            catch (TimeoutException)
            {
                _Logger.Warn("request NetVersion Timeout");
                _Queue.ReleaseSentRequest(reqId, houseNumber);
                return null;
            }
            finally
            {
                _GetCallbacks.TryRemove<string, GetRequestCallback>(reqId);
            }

        }

        /// <summary>
        /// By default this requests room 0 with an empty token and isCached false.
        /// </summary>
        public async Task<GetResponseEventArgs> SendDashboardAsync(string requestId, int houseNumber, int roomNumber = 0, string tokenId = "", bool isCached = false)
        {


            var tcs = new TaskCompletionSource<GetResponseEventArgs>();

            //Callback Delegate
            void RemoteGetCallback(GetResponseEventArgs args)
            {
                tcs.TrySetResult(args);
            }
            //Send Request
            _GetCallbacks.Add(requestId, RemoteGetCallback);
            try
            {
                SendDashboard(requestId, houseNumber, roomNumber, tokenId, isCached);
                var msTimeOut = GetRequestTimeOut();
                return await tcs.Task.TimeoutAfter(msTimeOut);
            }
            catch (TimeoutException)
            {
                _Logger.Warn("request Dashboard Timeout");
                _Queue.ReleaseSentRequest(requestId, houseNumber);
                return null;
            }
            finally
            {
                _GetCallbacks.TryRemove<string, GetRequestCallback>(requestId);
            }

        }

        /// <summary>
        /// General get for any command name; HandelRequestComplete uses it for the follow-up reads,
        /// and the overload below uses it with a fresh id.
        /// </summary>
        public async Task<GetResponseEventArgs> SendGetCommandAsync(string requestId, string name, int houseNumber, int roomNumber, string tokenId = "", bool isCached = false)
        {
            var tcs = new TaskCompletionSource<GetResponseEventArgs>();

            //Callback Delegate
            void RemoteGetCallback(GetResponseEventArgs args)
            {
                tcs.TrySetResult(args);
            }
            //Send Request
            _GetCallbacks.Add(requestId, RemoteGetCallback);
            try
            {
                SendGetCommand(requestId, name, houseNumber, tokenId, isCached, roomNumber);
                var msTimeOut = GetRequestTimeOut();
                return await tcs.Task.TimeoutAfter(msTimeOut);
            }
            catch (TimeoutException)
            {
                _Logger.Warn($"request {name} Timeout request type set");
                _Queue.ReleaseSentRequest(requestId, houseNumber);
                return null;
            }
            finally
            {
                _GetCallbacks.TryRemove<string, GetRequestCallback>(requestId);
            }

        }

        /// <summary>
        /// Makes a fresh Guid id and keeps the default token and cache flag.
        /// </summary>
        public async Task<GetResponseEventArgs> SendGetCommandAsync(string name, int houseNumber,
            int roomNumber)
        {
            var reqId = Guid.NewGuid().ToString();
            return await SendGetCommandAsync(reqId, name, houseNumber, roomNumber);
        }

        /// <summary>
        /// Set counterpart that registers in _SetCallbacks. Unlike the get senders it never returns
        /// null on timeout: the caller gets a failed result with GwResult.CTRL.
        /// </summary>
        public async Task<SetResponseEventArgs> SendSetCommandAsync(string requestId, int houseNumber, int roomNumber, HalTable table, string tokenId = "")
        {
            var tcs = new TaskCompletionSource<SetResponseEventArgs>();

            //Callback Delegate
            void RemoteSetCallback(SetResponseEventArgs args)
            {
                tcs.TrySetResult(args);
            }
            //Send Request
            _SetCallbacks.Add(requestId, RemoteSetCallback);
            try
            {
                SendSetCommand(requestId, houseNumber, roomNumber, table, tokenId);
                var msTimeOut = GetRequestTimeOut();
                return await tcs.Task.TimeoutAfter(msTimeOut);

            }
            catch (TimeoutException)
            {
                _Logger.Warn($"request {table.Name} Timeout request type get");
                _Queue.ReleaseSentRequest(requestId, houseNumber);
                return new SetResponseEventArgs(requestId, false, GwResult.CTRL);
            }
            finally
            {
                _SetCallbacks.TryRemove<string, SetRequestCallback>(requestId);
            }
        }

        public async Task<GetResponseEventArgs> SendCacheSignatureAsync(string requestId, int houseNumber, int roomNumber, string tokenId = "")
        {
            var tcs = new TaskCompletionSource<GetResponseEventArgs>();

            //Callback Delegate
            void RemoteGetCallback(GetResponseEventArgs args)
            {
                tcs.TrySetResult(args);
            }
            //Send Request
            _GetCallbacks.Add(requestId, RemoteGetCallback);
            try
            {
                SendCacheSignature(requestId, houseNumber, tokenId, roomNumber);
                var msTimeOut = GetRequestTimeOut();
                return await tcs.Task.TimeoutAfter(msTimeOut);
            }
            catch (TimeoutException)
            {
                _Logger.Warn("request CacheSignature Timeout");
                _Queue.ReleaseSentRequest(requestId, houseNumber);
                return null;
            }
            finally
            {
                _GetCallbacks.TryRemove<string, GetRequestCallback>(requestId);
            }


        }

        /// <summary>
        /// Passes the flag straight to the queue; the net search turns it on for its duration and
        /// resets it to false in a finally.
        /// </summary>
        public void SetInitializationMode(bool isInitialization)
        {
            _Queue.IsInitialization = isInitialization;
            _Logger.Debug($"SetInitializationMode {isInitialization}", "SetInitializationMode");
        }

        /// <summary>
        /// Parses a set command given as text: the table name, then "_", then XML whose Row
        /// children carry Id, Name and Value attributes. For T_&lt;Rows&gt;&lt;Row Id="1" Name="A"
        /// Value="5"/&gt;&lt;/Rows&gt; the table is T with one item 1, A, 5. Without "_&lt;" the
        /// index is -1 and Substring throws ArgumentOutOfRangeException.
        /// </summary>
        public async Task<SetResponseEventArgs> SendSetCommandAsync(string requestId, string setCommand, int houseNumber, int roomNumber, string tokenId = "")
        {
            var rowsAt = setCommand.IndexOf("_<", StringComparison.Ordinal);
            var table = new HalTable(setCommand.Substring(0, rowsAt));
            // rowsAt + 1 skips the underscore so parsing starts at "<". Only direct Row children
            // of the root element are read, and a missing Name or Value attribute becomes null.
            table.AddRange(System.Xml.Linq.XElement.Parse(setCommand.Substring(rowsAt + 1)).Elements("Row").Select(row =>
                new HalDataItem((int)row.Attribute("Id"), (string)row.Attribute("Name"), (string)row.Attribute("Value"), null, null, null, 0)));
            return await SendSetCommandAsync(requestId, houseNumber, roomNumber, table, tokenId);
        }

        /// <summary>
        /// The predicate ignores the address and decrements a captured copy of numberOfHouses, so
        /// it accepts the first numberOfHouses device address rows it is asked about. With 2 and
        /// three such rows, found is 2; zero or less finds none.
        /// </summary>
        public Task<GetResponseEventArgs> SendNetSearchAsync(string requestId, int numberOfHouses, bool isInitialization) =>
            SendNetSearchAsync(requestId, address => numberOfHouses-- > 0, isInitialization);

        /// <summary>
        /// Counts only device addresses present in the list; an address that appears on several
        /// rows counts once per row.
        /// </summary>
        public Task<GetResponseEventArgs> SendNetSearchAsync(string requestId, List<int> houseNumbers, bool isInitialization) =>
            SendNetSearchAsync(requestId, houseNumbers.Contains, isInitialization);

        // The gateway searches its network by itself: its virtual table lists the devices it found.
        private async Task<GetResponseEventArgs> SendNetSearchAsync(string requestId, Func<int, bool> isSearched, bool isInitialization)
        {
            // Initialization mode is on only for this search; the finally turns it off even if it
            // was on before the call.
            SetInitializationMode(isInitialization);
            try
            {
                var vt = await SendVirtualTableAsync(requestId);
                // A null result means the virtual table wait timed out.
                if (vt == null)
                    return new GetResponseEventArgs(requestId, null, false, false, GwResult.Timeout);
                // The predicate is called only for rows named DeviceAddress whose value parses as
                // an int, because && stops early; a missing table counts as zero.
                var found = vt.Table?.Rows.Where(r => r.Name == "DeviceAddress" && int.TryParse(r.Value, out var address) && isSearched(address)).Count() ?? 0;
                // A failed answer and a zero count both give Failed, and the table is still
                // returned.
                if (!vt.Succeeded || found == 0)
                    return new GetResponseEventArgs(requestId, vt.Table, false, false, GwResult.Failed) { Message = "no house found" };
                return new GetResponseEventArgs(requestId, vt.Table, true, false, GwResult.SUCCESS) { Message = found + " houses found" };
            }
            finally
            {
                SetInitializationMode(false);
            }
        }

        /// <summary>The language of the texts in the answers that follow.</summary>
        public int LanguageInx { get; private set; }

        /// <summary>
        /// Only stores the index and returns an already completed success result; nothing is queued
        /// or written.
        /// </summary>
        public Task<GetResponseEventArgs> SendLanguageInxCommandAsync(string requestId, int languageInx)
        {
            LanguageInx = languageInx;
            return Task.FromResult(new GetResponseEventArgs(requestId, null, true));
        }
    }
}
