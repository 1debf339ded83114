/*
 * Routes every event raise through a single entry point, Raise_Event, which takes a member of the
 * nested Events enum and fires the matching event among the 72 public events declared here. A few
 * members are matched one by one. Most are routed by where their numeric value falls between pairs
 * of START/END marker members, and each range goes to a private helper that switches on the
 * member. An optional object payload travels with the call. Some handlers receive it unchanged,
 * some get it converted to int or cast to ControllerInfo, and others get no arguments at all. The
 * class holds no state beyond the subscriber lists of its events.
 */
using System;

namespace DalnoMex
{
    /// <summary>
    /// Acts as a hub between code that reports progress or failures and code that reacts to them.
    /// Publishers call Raise_Event, and subscribers attach handlers to the events below. Each
    /// instance keeps its own subscriber lists, so a handler only sees raises made through the same
    /// instance it subscribed to.
    /// </summary>
    public class clsEventsManager
    {

        #region Public      

        /// <summary>
        /// Sets nothing up, so every event starts with no subscribers, and a raise made before
        /// anyone subscribes does nothing.
        /// </summary>
        public clsEventsManager()
        {
        }
        
        #region Public Events

        /// <summary>
        /// Each event is null until a handler is attached. That is why every raise below tests for
        /// null before invoking. Only code inside this class can invoke them; outside code can only
        /// add or remove handlers.
        /// </summary>
        public event ApplicationEndRequestEventHandler ApplicationEndRequest;
        public event AbortControllerTableReadingEventHandler AbortControllerTableReading;
        public event StopHousesScanEventHandler StopHousesScan;
        /// <summary>
        /// Receives Raise_Event's EventParam exactly as passed, with no conversion, typed as the
        /// new state object.
        /// </summary>
        public event ChangeLoadControllerTableToUIStateEventHandler ChangeLoadControllerTableToUIState;
        public event ShowAlarmEventHandler ShowAlarm;
        public event RequestToDisconnectEventHandler RequestToDisconnect;
        /// <summary>
        /// Has no Events member of its own, so it can only fire as the second half of a
        /// NetworkRecovered raise, right after NetworkRecovered's own handlers have run.
        /// </summary>
        public event CommunicationRecoveredEventHandler CommunicationRecovered;
        public event NetworkFailorEventHandler NetworkFailor;
        public event NetworkRecoveredEventHandler NetworkRecovered;
        /// <summary>
        /// Its handlers receive the payload after Convert.ToInt32, not the raw object, unlike
        /// DBBlockReceived on the next line, which receives the object as passed.
        /// </summary>
        public event BlockReceivedEventHandler BlockReceived;
        public event DBBlockReceivedEventHandler DBBlockReceived;
        public event UpdateProgressBarEventHandler UpdateProgressBar;
        public event SetProgressBarMaxValueEventHandler SetProgressBarMaxValue;
        public event FreezeRNPBytesReceiveEventHandlerEventHandler FreezeRNPBytesReceiveEventHandler;
        public event ResumeRNPBytesReceiveEventHandlerEventHandler ResumeRNPBytesReceiveEventHandler;
        public event DisplayBlocksBarEventHandler DisplayBlocksBar;
        public event DisconnectRequestByUserEventHandler DisconnectRequestByUser;
        public event AbortCollectingProcessEventHandler AbortCollectingProcess;
        public event TableCollectStartEventHandler TableCollectStart;
        public event TableCollectDoneEventHandler TableCollectDone;
        public event CollectSaveToDatabseStartEventHandler CollectSaveToDatabseStart;
        public event CollectSaveToDatabseDoneEventHandler CollectSaveToDatabseDone;
        public event HouseCollectDoneEventHandler HouseCollectDone;
        public event CollectSaveToFileStartEventHandler CollectSaveToFileStart;
        public event CollectSaveToFileDoneEventHandler CollectSaveToFileDone;
        public event CollectSaveToFileProgressEventHandler CollectSaveToFileProgress;
        public event CollectUploadStartEventHandler CollectUploadStart;
        public event CollectUploadDoneEventHandler CollectUploadDone;
        public event CollectProcessFinishedEventHandler CollectProcessFinished;
        public event CollectErrorEventHandler CollectError;
        public event ProtocolErrorEventHandler ProtocolError;
        public event ConnectionFailorEventHandler ConnectionFailor;
        public event FreezeCollectProgressbarUpdateEventHandler FreezeCollectProgressbarUpdate;
        public event ResumeCollectProgressbarUpdateEventHandler ResumeCollectProgressbarUpdate;
        public event DoneReadingHistoryTableEventHandler DoneReadingHistoryTable;
        public event SL_ProcessStartEventHandler SL_ProcessStart;
        public event SL_DownloadDataFromControllerStartEventHandler SL_DownloadDataFromControllerStart;
        public event SL_StartReadTableEventHandler SL_StartReadTable;
        public event SL_ReadTableFromControllerIsInProccessEventHandler SL_ReadTableFromControllerIsInProccess;
        public event SL_ReadTableDoneEventHandler SL_ReadTableDone;
        public event SL_ReadTableFromControllerFailedEventHandler SL_ReadTableFromControllerFailed;
        public event SL_StartSaveTableDataToFileEventHandler SL_StartSaveTableDataToFile;
        public event SL_SaveingToFileIsInProcessEventHandler SL_SaveingToFileIsInProcess;
        public event SL_RequestAbortDownloadProcessEventHandler SL_RequestAbortDownloadProcess;
        public event SL_ResumeDownloadProcessEventHandler SL_ResumeDownloadProcess;
        public event SL_AbortDownloadProcessEventHandler SL_AbortDownloadProcess;
        public event SL_DownloadDataFromControllerEndEventHandler SL_DownloadDataFromControllerEnd;
        public event SL_UploadDataToControllerStartEventHandler SL_UploadDataToControllerStart;
        public event SL_StartReadTableDataFromFileEventHandler SL_StartReadTableDataFromFile;
        public event SL_ReadTableFromFileIsInProccessEventHandler SL_ReadTableFromFileIsInProccess;
        public event SL_ReadTableFromFileDoneEventHandler SL_ReadTableFromFileDone;
        public event SL_ReadTableFromFileFailedEventHandler SL_ReadTableFromFileFailed;
        public event SL_StartTransmitTableDataToContollerEventHandler SL_StartTransmitTableDataToContoller;
        public event SL_TransmitingDataToControllerIsInProcessEventHandler SL_TransmitingDataToControllerIsInProcess;
        public event SL_TransmitingDataToControllerDoneEventHandler SL_TransmitingDataToControllerDone;
        public event SL_TransmitingDataToControllerFailedEventHandler SL_TransmitingDataToControllerFailed;
        public event SL_UploadDataToControllerEndEventHandler SL_UploadDataToControllerEnd;
        public event SL_ProcessFinishEventHandler SL_ProcessFinish;
        public event SL_RequestAbortUploadProcessEventHandler SL_RequestAbortUploadProcess;
        public event SL_ResumeUploadProcessEventHandler SL_ResumeUploadProcess;
        public event SL_AbortUploadProcessEventHandler SL_AbortUploadProcess;
        public event PingOKEventHandler PingOK;
        public event PingFailedEventHandler PingFailed;
        public event PingToAllControllersFinishedEventHandler PingToAllControllersFinished;
        public event LoadControllerStartEventHandler LoadControllerStart;
        /// <summary>
        /// The only event whose payload is cast to a concrete class type rather than passed as
        /// object or converted to int.
        /// </summary>
        public event LoadControllerDoneOKEventHandler LoadControllerDoneOK;
        public event LoadControllerFailedEventHandler LoadControllerFailed;
        public event LoadControllersProcessDoneEventHandler LoadControllersProcessDone;
        /// <summary>
        /// The only event that also carries the house number, room number and token passed to
        /// Raise_Event; every other event ignores those arguments.
        /// </summary>
        public event ErrExcutingRequestEventHandler ErrExcutingRequest;
        public event BeforeSearchRangeEventHandler BeforeSearchRange;
        public event BeforeLoadingControllerLayoutEventHandler BeforeLoadingControllerLayout;
        public event AfterCachingTableEventHandler AfterCachingTable;

        #endregion {Public Event}

        #region Event Sender

        /// <summary>
        /// Dispatches by value: single-member checks come first, then the inclusive START/END range
        /// tests, then three more single members. The first matching branch wins, and a member that
        /// matches none raises nothing and reports nothing. HouseNumber, TokenID and RoomNumber are
        /// only forwarded for the request-handling range, and their defaults (0, null, 0) reach the
        /// handler whenever the caller leaves them out. Handlers run synchronously on the caller's
        /// thread. A handler that throws stops any later handlers of that event and propagates the
        /// exception back out of this call.
        /// </summary>
        public void Raise_Event(Events RequestedEvent, object EventParam = null, int HouseNumber = 0, string TokenID = null, int RoomNumber = 0)
        {
            // These first six members sit before COMMUNICATION_EVENTS_START in the enum, so no
            // range test below would catch them. Each needs its own equality check.
            if (RequestedEvent == Events.AbortControllerTableReading)
            {
                if ((AbortControllerTableReading != null))
                    AbortControllerTableReading();
            }
            else if (RequestedEvent == Events.StopHousesScan)
            {
                if ((StopHousesScan != null))
                    StopHousesScan();
            }
            else if (RequestedEvent == Events.ApplicationEndRequest)
            {
                if ((ApplicationEndRequest != null))
                    ApplicationEndRequest();
            }
            else if (RequestedEvent == Events.ChangeLoadControllerTableToUIState)
            {
                // The payload is handed over untouched; no conversion is applied here.
                if ((ChangeLoadControllerTableToUIState != null))
                    ChangeLoadControllerTableToUIState(EventParam);
            }
            else if (RequestedEvent == Events.ShowAlarm)
            {
                if ((ShowAlarm != null))
                    ShowAlarm();
            }
            else if (RequestedEvent == Events.RequestToDisconnect)
            {
                // RequestToDisconnect lies between COMMUNICATOR_EVENTS_START and
                // COMMUNICATOR_EVENTS_END, but no branch tests that range. This equality check is
                // the only path by which its handlers fire.
                if ((RequestToDisconnect != null))
                    RequestToDisconnect();
            }
            else if ((RequestedEvent >= Events.COMMUNICATION_EVENTS_START) && (RequestedEvent <= Events.COMMUNICATION_EVENTS_END))
            {
                // The range test relies on the enum's implicit numbering. With
                // ApplicationEndRequest = 0, COMMUNICATION_EVENTS_START is 6 and
                // COMMUNICATION_EVENTS_END is 13. NetworkFailor = 7 passes 6 <= 7 <= 13 and is
                // handed to RaiseCommunicationEvents. The marker members themselves also pass,
                // because both bounds are inclusive, but they match no case in the helper and so
                // raise nothing.
                RaiseCommunicationEvents(RequestedEvent, EventParam);
            }
            else if ((RequestedEvent >= Events.PROGRESSBAR_EVENTS_START) && (RequestedEvent <= Events.PROGRESSBAR_EVENTS_END))
            {
                // Covers BlockReceived through ResumeRNPBytesReceiveEventHandler, the seven
                // members between PROGRESSBAR_EVENTS_START and PROGRESSBAR_EVENTS_END.
                RaiseProgressBarEvents(RequestedEvent, EventParam);
            }
            else if ((RequestedEvent >= Events.COLLECT_EVENTS_START) && (RequestedEvent <= Events.COLLECT_EVENTS_END))
            {
                // Covers the sixteen members from AbortCollectingProcess to
                // DoneReadingHistoryTable, numbered 27 to 42 between the markers at 26 and 43.
                RaiseCollectEvents(RequestedEvent, EventParam);
            }
            else if ((RequestedEvent >= Events.SAVE_LOAD_EVENTS_START) && (RequestedEvent <= Events.SAVE_LOAD_EVENTS_END))
            {
                // Covers every SL_ member. A new save/load member placed outside these two markers
                // would skip this branch and raise nothing.
                RaiseSaveAndLoadEvents(RequestedEvent, EventParam);
            }
            else if ((RequestedEvent >= Events.PING_PROCESS_EVENTS_START) && (RequestedEvent <= Events.PING_PROCESS_EVENTS_END))
            {
                // Covers PingOK, PingFailed and PingToAllControllersFinished.
                RaisePingEvents(RequestedEvent, EventParam);
            }
            else if ((RequestedEvent >= Events.LOAD_CONTROLLER_PROCESS_EVENTS_START) && (RequestedEvent <= Events.LOAD_CONTROLLER_PROCESS_EVENTS_END))
            {
                // Covers the four load-controller members, two of which have their payload
                // converted before it reaches handlers.
                RaiseLoadControllersEvents(RequestedEvent, EventParam);
            }
            else if ((RequestedEvent >= Events.REQUEST_HANDLING_START) && (RequestedEvent <= Events.REQUEST_HANDLING_END))
            {
                // Passes the arguments in the order HouseNumber, RoomNumber, TokenID, which
                // differs from Raise_Event's own parameter order (HouseNumber, TokenID,
                // RoomNumber). Keep this in mind when editing either signature, since the two ints
                // could be swapped without a compile error.
                RaiseRequestsEvents(HouseNumber, RoomNumber, TokenID, RequestedEvent, EventParam);
            }
            else if (RequestedEvent == Events.BEFORE_PING_PROCESS_STARTS)
            {
                // BEFORE_PING_PROCESS_STARTS, BEFORE_LOADING_CONTROLLER_LAYOUT and
                // AFTER_CACHING_TABLE come after every range in the enum. Each is matched directly
                // and sent to its own small helper.
                RaiseBeforeSearchRangeEvent();
            }
            else if (RequestedEvent == Events.BEFORE_LOADING_CONTROLLER_LAYOUT)
            {
                RaiseBeforeLoadingControllerLayoutEvent();
            }
            else if (RequestedEvent == Events.AFTER_CACHING_TABLE)
            {
                // Only this one of the three trailing members forwards the payload.
                RaiseAfterCachingTableEvent(EventParam);
            }
        }

        /// <summary>
        /// Reached only for values inside the communication range. A value in that range without a
        /// case falls out of the switch silently.
        /// </summary>
        private void RaiseCommunicationEvents(Events RequestedEvent, object EventParam)
        {
            switch (RequestedEvent)
            {
                // Forwards the payload as an untyped object describing the failure.
                case Events.NetworkFailor:
                    if ((NetworkFailor != null))
                        NetworkFailor(EventParam);
                    break;
                // One raise fires two events in a fixed order: NetworkRecovered handlers run
                // first, then CommunicationRecovered handlers. If a NetworkRecovered handler
                // throws, CommunicationRecovered is not raised.
                case Events.NetworkRecovered:
                    if ((NetworkRecovered != null))
                        NetworkRecovered();
                    
                    if ((CommunicationRecovered != null))
                        CommunicationRecovered();

                    break;
                // Takes no payload, so any EventParam the caller supplies is dropped.
                case Events.DisconnectRequestByUser:
                    if ((DisconnectRequestByUser != null))
                        DisconnectRequestByUser();
                    break;
                // ProtocolError and ConnectionFailor below both forward the payload unchanged as
                // object.
                case Events.ProtocolError:
                    if ((ProtocolError != null))
                        ProtocolError(EventParam);
                    break;
                case Events.ConnectionFailor:
                    if ((ConnectionFailor != null))
                        ConnectionFailor(EventParam);
                    break;
            }
        }

        /// <summary>
        /// Reached only for values inside the progress-bar range. Two of its cases turn the payload
        /// into an int and the rest pass it through or drop it.
        /// </summary>
        private void RaiseProgressBarEvents(Events RequestedEvent, object EventParam)
        {
            switch (RequestedEvent)
            {
                // Convert.ToInt32 turns a null payload into 0, parses a numeric string, and rounds
                // a floating value to the nearest even integer (2.5 becomes 2, 3.5 becomes 4). A
                // payload it cannot convert throws before any handler runs, and the exception
                // leaves Raise_Event. The conversion sits inside the null check, so with no
                // subscribers it is never attempted.
                case Events.BlockReceived:
                    if ((BlockReceived != null))
                        BlockReceived(Convert.ToInt32(EventParam));
                    break;
                // Unlike BlockReceived, the payload is not converted here; handlers receive the
                // object as passed.
                case Events.DBBlockReceived:
                    if ((DBBlockReceived != null))
                        DBBlockReceived(EventParam);
                    break;
                case Events.UpdateProgressBar:
                    if ((UpdateProgressBar != null))
                        UpdateProgressBar(EventParam);
                    break;
                // Uses the same Convert.ToInt32 conversion as BlockReceived, so a missing payload
                // arrives as a maximum of 0 and an unconvertible one throws.
                case Events.SetProgressBarMaxValue:
                    if ((SetProgressBarMaxValue != null))
                        SetProgressBarMaxValue(Convert.ToInt32(EventParam));
                    break;
                // The member and event names both end in EventHandler, and the delegate type adds
                // a second suffix. Match on the names as they stand.
                case Events.FreezeRNPBytesReceiveEventHandler:
                    if ((FreezeRNPBytesReceiveEventHandler != null))
                        FreezeRNPBytesReceiveEventHandler();
                    break;
                case Events.ResumeRNPBytesReceiveEventHandler:
                    if ((ResumeRNPBytesReceiveEventHandler != null))
                        ResumeRNPBytesReceiveEventHandler();
                    break;
                // Takes no payload; EventParam is ignored.
                case Events.DisplayBlocksBar:
                    if ((DisplayBlocksBar != null))
                        DisplayBlocksBar();
                    break;
            }
        }

        /// <summary>
        /// Reached only for values inside the collect range. Case order here has no effect, since
        /// each case is matched by value.
        /// </summary>
        private void RaiseCollectEvents(Events RequestedEvent, object EventParam)
        {
            switch (RequestedEvent)
            {
                // TableCollectDone and TableCollectStart forward the payload unchanged as table
                // information.
                case Events.TableCollectDone:
                    if ((TableCollectDone != null))
                        TableCollectDone(EventParam);
                    break;

                case Events.TableCollectStart:
                    if ((TableCollectStart != null))
                        TableCollectStart(EventParam);
                    break;

                // Takes no payload; any EventParam is dropped.
                case Events.AbortCollectingProcess:
                    if ((AbortCollectingProcess != null))
                        AbortCollectingProcess();
                    break;

                // The file-save start, progress and done cases, and the upload start and done
                // cases, all pass the payload through unchanged.
                case Events.CollectSaveToFileStart:
                    if ((CollectSaveToFileStart != null))
                        CollectSaveToFileStart(EventParam);
                    break;

                case Events.CollectUploadStart:
                    if ((CollectUploadStart != null))
                        CollectUploadStart(EventParam);
                    break;

                case Events.CollectUploadDone:
                    if ((CollectUploadDone != null))
                        CollectUploadDone(EventParam);
                    break;

                case Events.CollectSaveToFileProgress:
                    if ((CollectSaveToFileProgress != null))
                        CollectSaveToFileProgress(EventParam);
                    break;

                case Events.CollectSaveToFileDone:
                    if ((CollectSaveToFileDone != null))
                        CollectSaveToFileDone(EventParam);
                    break;

                case Events.CollectProcessFinished:
                    if ((CollectProcessFinished != null))
                        CollectProcessFinished();
                    break;

                // The payload is converted with Convert.ToInt32, so a null payload reaches
                // handlers as house 0, and a non-numeric one throws before any handler runs.
                case Events.HouseCollectDone:
                    if ((HouseCollectDone != null))
                        HouseCollectDone(Convert.ToInt32(EventParam));
                    break;

                // Forwards error information as an untyped object. Handlers must cast it
                // themselves.
                case Events.CollectError:
                    if ((CollectError != null))
                        CollectError(EventParam);
                    break;

                // The database save start and done events take no payload.
                case Events.CollectSaveToDatabseStart:
                    if ((CollectSaveToDatabseStart != null))
                        CollectSaveToDatabseStart();
                    break;

                case Events.CollectSaveToDatabseDone:
                    if ((CollectSaveToDatabseDone != null))
                        CollectSaveToDatabseDone();
                    break;

                // The freeze and resume cases take no payload; they are separate events, and
                // pairing them is left to the callers.
                case Events.FreezeCollectProgressbarUpdate:
                    if ((FreezeCollectProgressbarUpdate != null))
                        FreezeCollectProgressbarUpdate();
                    break;

                case Events.ResumeCollectProgressbarUpdate:
                    if ((ResumeCollectProgressbarUpdate != null))
                        ResumeCollectProgressbarUpdate();
                    break;

                // Takes no payload, although it sits in the collect range alongside events that
                // do.
                case Events.DoneReadingHistoryTable:
                    if ((DoneReadingHistoryTable != null))
                        DoneReadingHistoryTable();
                    break;

            }
        }

        /// <summary>
        /// Reached only for values inside the save/load range. Payload-carrying cases forward the
        /// object unchanged, and the "in process", abort, resume and start/finish cases take none.
        /// </summary>
        private void RaiseSaveAndLoadEvents(Events RequestedEvent, object EventParam)
        {
            switch (RequestedEvent)
            {
                // SL_ProcessStart and SL_ProcessFinish bracket the whole save/load flow and carry
                // no payload.
                case Events.SL_ProcessStart:
                    if ((SL_ProcessStart != null))
                        SL_ProcessStart();
                    break;

                case Events.SL_DownloadDataFromControllerStart:
                    if ((SL_DownloadDataFromControllerStart != null))
                        SL_DownloadDataFromControllerStart(EventParam);
                    break;

                case Events.SL_StartReadTable:
                    if ((SL_StartReadTable != null))
                        SL_StartReadTable(EventParam);
                    break;

                // The "in process" notifications carry no payload, so handlers cannot tell which
                // table they refer to from the call alone.
                case Events.SL_ReadTableFromControllerIsInProccess:
                    if ((SL_ReadTableFromControllerIsInProccess != null))
                        SL_ReadTableFromControllerIsInProccess();
                    break;

                case Events.SL_ReadTableDone:
                    if ((SL_ReadTableDone != null))
                        SL_ReadTableDone(EventParam);
                    break;

                // Failure events forward the same kind of untyped object as the start and done
                // events, leaving handlers to read the failure from it.
                case Events.SL_ReadTableFromControllerFailed:
                    if ((SL_ReadTableFromControllerFailed != null))
                        SL_ReadTableFromControllerFailed(EventParam);
                    break;

                case Events.SL_StartSaveTableDataToFile:
                    if ((SL_StartSaveTableDataToFile != null))
                        SL_StartSaveTableDataToFile(EventParam);
                    break;

                case Events.SL_SaveingToFileIsInProcess:
                    if ((SL_SaveingToFileIsInProcess != null))
                        SL_SaveingToFileIsInProcess();
                    break;

                case Events.SL_DownloadDataFromControllerEnd:
                    if ((SL_DownloadDataFromControllerEnd != null))
                        SL_DownloadDataFromControllerEnd(EventParam);
                    break;

                // Download has three separate control events—request abort, resume and
                // abort—raised independently. Nothing here enforces an order between them.
                case Events.SL_RequestAbortDownloadProcess:
                    if ((SL_RequestAbortDownloadProcess != null))
                        SL_RequestAbortDownloadProcess();
                    break;

                case Events.SL_ResumeDownloadProcess:
                    if ((SL_ResumeDownloadProcess != null))
                        SL_ResumeDownloadProcess();
                    break;

                case Events.SL_AbortDownloadProcess:
                    if ((SL_AbortDownloadProcess != null))
                        SL_AbortDownloadProcess();
                    break;

                // The upload side mirrors the download side: a start, a read-from-file phase, a
                // transmit phase and an end, each with start, in-process, done and failed
                // notifications where declared.
                case Events.SL_UploadDataToControllerStart:
                    if ((SL_UploadDataToControllerStart != null))
                        SL_UploadDataToControllerStart(EventParam);
                    break;

                case Events.SL_StartReadTableDataFromFile:
                    if ((SL_StartReadTableDataFromFile != null))
                        SL_StartReadTableDataFromFile(EventParam);
                    break;

                case Events.SL_ReadTableFromFileIsInProccess:
                    if ((SL_ReadTableFromFileIsInProccess != null))
                        SL_ReadTableFromFileIsInProccess();
                    break;

                case Events.SL_ReadTableFromFileDone:
                    if ((SL_ReadTableFromFileDone != null))
                        SL_ReadTableFromFileDone(EventParam);
                    break;

                case Events.SL_ReadTableFromFileFailed:
                    if ((SL_ReadTableFromFileFailed != null))
                        SL_ReadTableFromFileFailed(EventParam);
                    break;

                case Events.SL_StartTransmitTableDataToContoller:
                    if ((SL_StartTransmitTableDataToContoller != null))
                        SL_StartTransmitTableDataToContoller(EventParam);
                    break;

                case Events.SL_TransmitingDataToControllerIsInProcess:
                    if ((SL_TransmitingDataToControllerIsInProcess != null))
                        SL_TransmitingDataToControllerIsInProcess();
                    break;

                case Events.SL_TransmitingDataToControllerDone:
                    if ((SL_TransmitingDataToControllerDone != null))
                        SL_TransmitingDataToControllerDone(EventParam);
                    break;

                case Events.SL_TransmitingDataToControllerFailed:
                    if ((SL_TransmitingDataToControllerFailed != null))
                        SL_TransmitingDataToControllerFailed(EventParam);
                    break;

                case Events.SL_UploadDataToControllerEnd:
                    if ((SL_UploadDataToControllerEnd != null))
                        SL_UploadDataToControllerEnd(EventParam);
                    break;

                // These upload abort and resume events work like the download ones and also carry
                // no payload.
                case Events.SL_RequestAbortUploadProcess:
                    if ((SL_RequestAbortUploadProcess != null))
                        SL_RequestAbortUploadProcess();
                    break;

                case Events.SL_ResumeUploadProcess:
                    if ((SL_ResumeUploadProcess != null))
                        SL_ResumeUploadProcess();
                    break;

                case Events.SL_AbortUploadProcess:
                    if ((SL_AbortUploadProcess != null))
                        SL_AbortUploadProcess();
                    break;

                case Events.SL_ProcessFinish:
                    if ((SL_ProcessFinish != null))
                        SL_ProcessFinish();
                    break;

            }
        }

        /// <summary>
        /// Reached only for values inside the ping range. All three cases forward the payload
        /// unchanged.
        /// </summary>
        private void RaisePingEvents(Events RequestedEvent, object EventParam)
        {
            switch (RequestedEvent)
            {
                case Events.PingOK:
                    if ((PingOK != null))
                        PingOK(EventParam);
                    break;
                case Events.PingFailed:
                    if ((PingFailed != null))
                        PingFailed(EventParam);
                    break;

                // Also receives the payload, so a caller can report summary data along with the
                // end of the ping run.
                case Events.PingToAllControllersFinished:
                    if ((PingToAllControllersFinished != null))
                        PingToAllControllersFinished(EventParam);
                    break;
            }
        }

        /// <summary>
        /// Reached only for values inside the load-controller range. The payload is converted
        /// differently per case: to int, cast to ControllerInfo, or dropped.
        /// </summary>
        private void RaiseLoadControllersEvents(Events RequestedEvent, object EventParam)
        {
            switch (RequestedEvent)
            {
                // Converted with Convert.ToInt32 and delivered as a house number, so null becomes
                // house 0.
                case Events.LoadControllerStart:
                    if ((LoadControllerStart != null))
                        LoadControllerStart(Convert.ToInt32(EventParam));
                    break;
                // A direct cast: a null payload passes through as null, while any object not of
                // type ControllerInfo throws InvalidCastException before handlers run.
                case Events.LoadControllerDoneOK:
                    if ((LoadControllerDoneOK != null))
                        LoadControllerDoneOK((ControllerInfo)EventParam);
                    break;
                // Converted the same way as LoadControllerStart, giving handlers the house number
                // that failed.
                case Events.LoadControllerFailed:
                    if ((LoadControllerFailed != null))
                        LoadControllerFailed(Convert.ToInt32(EventParam));
                    break;

                // Signals the end of the whole load run and takes no payload.
                case Events.LoadControllersProcessDone:
                    if ((LoadControllersProcessDone != null))
                        LoadControllersProcessDone();
                    break;
            }
        }

        /// <summary>
        /// Currently handles a single member. The extra house, room and token arguments exist so
        /// that handlers can identify which request failed.
        /// </summary>
        private void RaiseRequestsEvents(int HouseNumber, int RoomNumber, string TokenID, Events RequestedEvent, object EventParam)
        {
            switch (RequestedEvent)
            {
                // Forwards all four values, with the payload last as untyped data.
                case Events.ErrExcutingRequest:
                    if ((ErrExcutingRequest != null))
                        ErrExcutingRequest(HouseNumber, RoomNumber, TokenID, EventParam);
                    break;

            }
        }

        /// <summary>
        /// Fired for BEFORE_PING_PROCESS_STARTS; the method name and the event name differ from the
        /// enum member's name.
        /// </summary>
        private void RaiseBeforeSearchRangeEvent()
        {
            if ((BeforeSearchRange != null))
                BeforeSearchRange();
        }

        /// <summary>
        /// Fired for BEFORE_LOADING_CONTROLLER_LAYOUT and takes no payload.
        /// </summary>
        private void RaiseBeforeLoadingControllerLayoutEvent()
        {
            if ((BeforeLoadingControllerLayout != null))
                BeforeLoadingControllerLayout();
        }

        /// <summary>
        /// Fired for AFTER_CACHING_TABLE, passing the payload through unchanged.
        /// </summary>
        private void RaiseAfterCachingTableEvent(object EventParam)
        {
            if ((AfterCachingTable != null))
                AfterCachingTable(EventParam);
        }

        #endregion {EventSender}

        #endregion {Public}

        #region Public Delegates

        /// <summary>
        /// Nested delegate types, so outside code names them through the class, for example
        /// clsEventsManager.BlockReceivedEventHandler. Each one's parameter list must match the
        /// arguments the raise helpers supply.
        /// </summary>
        public delegate void ApplicationEndRequestEventHandler();
        public delegate void AbortControllerTableReadingEventHandler();
        public delegate void StopHousesScanEventHandler();
        public delegate void ChangeLoadControllerTableToUIStateEventHandler(object NewState);
        public delegate void RequestToDisconnectEventHandler();
        public delegate void CommunicationRecoveredEventHandler();
        public delegate void NetworkFailorEventHandler(object FailorData);
        public delegate void NetworkRecoveredEventHandler();
        /// <summary>
        /// Declared with an int parameter, which is why the progress-bar helper converts the
        /// payload before invoking it.
        /// </summary>
        public delegate void BlockReceivedEventHandler(int BlockNumber);
        public delegate void DBBlockReceivedEventHandler(object BlockData);
        public delegate void UpdateProgressBarEventHandler(object ProgressBarUpdateData);
        public delegate void SetProgressBarMaxValueEventHandler(int MaxValue);
        public delegate void FreezeRNPBytesReceiveEventHandlerEventHandler();
        public delegate void ResumeRNPBytesReceiveEventHandlerEventHandler();
        public delegate void DisplayBlocksBarEventHandler();
        public delegate void DisconnectRequestByUserEventHandler();
        public delegate void AbortCollectingProcessEventHandler();
        public delegate void TableCollectStartEventHandler(object TableInfo);
        public delegate void TableCollectDoneEventHandler(object TableInfo);
        public delegate void CollectSaveToDatabseStartEventHandler();
        public delegate void CollectSaveToDatabseDoneEventHandler();
        public delegate void HouseCollectDoneEventHandler(int HouseID);
        public delegate void CollectSaveToFileStartEventHandler(object Info);
        public delegate void CollectSaveToFileDoneEventHandler(object Info);
        public delegate void CollectSaveToFileProgressEventHandler(object Info);
        public delegate void CollectUploadStartEventHandler(object Info);
        public delegate void CollectUploadDoneEventHandler(object Info);
        public delegate void CollectProcessFinishedEventHandler();
        public delegate void CollectErrorEventHandler(object ErrorInfo);
        public delegate void ProtocolErrorEventHandler(object objProtocolError);
        public delegate void ConnectionFailorEventHandler(object FailorInfo);
        public delegate void ShowAlarmEventHandler();
        public delegate void FreezeCollectProgressbarUpdateEventHandler();
        public delegate void ResumeCollectProgressbarUpdateEventHandler();
        public delegate void DoneReadingHistoryTableEventHandler();
        public delegate void SL_ProcessStartEventHandler();
        public delegate void SL_DownloadDataFromControllerStartEventHandler(object GUIInfo);
        public delegate void SL_StartReadTableEventHandler(object GUIInfo);
        public delegate void SL_ReadTableFromControllerIsInProccessEventHandler();
        public delegate void SL_ReadTableDoneEventHandler(object GUIInfo);
        public delegate void SL_ReadTableFromControllerFailedEventHandler(object GUIInfo);
        public delegate void SL_StartSaveTableDataToFileEventHandler(object GUIInfo);
        public delegate void SL_SaveingToFileIsInProcessEventHandler();
        public delegate void SL_RequestAbortDownloadProcessEventHandler();
        public delegate void SL_ResumeDownloadProcessEventHandler();
        public delegate void SL_AbortDownloadProcessEventHandler();
        public delegate void SL_DownloadDataFromControllerEndEventHandler(object GUIInfo);
        public delegate void SL_UploadDataToControllerStartEventHandler(object GUIInfo);
        public delegate void SL_StartReadTableDataFromFileEventHandler(object GUIInfo);
        public delegate void SL_ReadTableFromFileIsInProccessEventHandler();
        public delegate void SL_ReadTableFromFileDoneEventHandler(object GUIInfo);
        public delegate void SL_ReadTableFromFileFailedEventHandler(object GUIInfo);
        public delegate void SL_StartTransmitTableDataToContollerEventHandler(object GUIInfo);
        public delegate void SL_TransmitingDataToControllerIsInProcessEventHandler();
        public delegate void SL_TransmitingDataToControllerDoneEventHandler(object GUIInfo);
        public delegate void SL_TransmitingDataToControllerFailedEventHandler(object GUIInfo);
        public delegate void SL_UploadDataToControllerEndEventHandler(object GUIInfo);
        public delegate void SL_ProcessFinishEventHandler();
        public delegate void SL_RequestAbortUploadProcessEventHandler();
        public delegate void SL_ResumeUploadProcessEventHandler();
        public delegate void SL_AbortUploadProcessEventHandler();
        public delegate void PingOKEventHandler(object PingOKData);
        public delegate void PingFailedEventHandler(object PingOKData);
        public delegate void PingToAllControllersFinishedEventHandler(object PingOKData);
        public delegate void LoadControllerStartEventHandler(int HouseNumber);
        /// <summary>
        /// The parameter shares its name with its type; inside a handler written against this
        /// signature, the name refers to the parameter.
        /// </summary>
        public delegate void LoadControllerDoneOKEventHandler(ControllerInfo ControllerInfo);
        public delegate void LoadControllerFailedEventHandler(int HouseNumber);
        public delegate void LoadControllersProcessDoneEventHandler();
        /// <summary>
        /// Parameter order here is house, room, token, data, which matches the call in
        /// RaiseRequestsEvents.
        /// </summary>
        public delegate void ErrExcutingRequestEventHandler(int HouseNumber, int RoomNumber, string TokenID, object Data);
        public delegate void BeforeSearchRangeEventHandler();
        public delegate void BeforeLoadingControllerLayoutEventHandler();
        public delegate void AfterCachingTableEventHandler(object EventParam);

        #endregion

        #region Public Enums

        /// <summary>
        /// Members take implicit values starting at 0 in declaration order. The range tests in
        /// Raise_Event depend on this order. Inserting, moving or reordering a member shifts every
        /// later value and can move a member into or out of a range.
        /// </summary>
        public enum Events
        {
            /// <summary>
            /// The first six members are checked one by one in Raise_Event rather than through a
            /// range.
            /// </summary>
            ApplicationEndRequest,
            AbortControllerTableReading,
            StopHousesScan,
            ChangeLoadControllerTableToUIState,
            ShowAlarm,

            CountdownTimerExpire,

            /// <summary>
            /// Members ending in _START and _END are markers, not events. They only bound the
            /// inclusive range tests, and raising one does nothing.
            /// </summary>
            COMMUNICATION_EVENTS_START,
            NetworkFailor,
            NetworkRecovered,
            DisconnectRequestByUser,
            Disconnect,
            ProtocolError,
            ConnectionFailor,
            COMMUNICATION_EVENTS_END,

            /// <summary>
            /// This pair brackets RequestToDisconnect, which Raise_Event handles through a direct
            /// check instead of a range test.
            /// </summary>
            COMMUNICATOR_EVENTS_START,
            RequestToDisconnect,
            COMMUNICATOR_EVENTS_END,

            /// <summary>
            /// A new progress-bar member must go between these two markers and also needs a case in
            /// RaiseProgressBarEvents; otherwise it raises nothing.
            /// </summary>
            PROGRESSBAR_EVENTS_START,
            BlockReceived,
            UpdateProgressBar,
            SetProgressBarMaxValue,
            DisplayBlocksBar,
            DBBlockReceived,
            FreezeRNPBytesReceiveEventHandler,
            ResumeRNPBytesReceiveEventHandler,
            PROGRESSBAR_EVENTS_END,

            /// <summary>
            /// The collect range runs from value 26 to value 43 with the current member order.
            /// </summary>
            COLLECT_EVENTS_START,
            AbortCollectingProcess,
            TableCollectStart,
            TableCollectDone,
            CollectSaveToDatabseStart,
            CollectSaveToDatabseDone,
            CollectSaveToFileStart,
            CollectSaveToFileProgress,
            CollectSaveToFileDone,
            CollectUploadStart,
            CollectUploadDone,
            HouseCollectDone,
            CollectProcessFinished,
            CollectError,
            FreezeCollectProgressbarUpdate,
            ResumeCollectProgressbarUpdate,
            DoneReadingHistoryTable,
            COLLECT_EVENTS_END,

            /// <summary>
            /// A new save/load member needs both a slot inside these markers and a case in
            /// RaiseSaveAndLoadEvents.
            /// </summary>
            SAVE_LOAD_EVENTS_START,
            SL_ProcessStart,
            SL_DownloadDataFromControllerStart,
            SL_StartReadTable,
            SL_ReadTableFromControllerIsInProccess,
            SL_ReadTableDone,
            SL_ReadTableFromControllerFailed,
            SL_StartSaveTableDataToFile,
            SL_SaveingToFileIsInProcess,
            SL_DownloadDataFromControllerEnd,
            SL_RequestAbortDownloadProcess,
            SL_ResumeDownloadProcess,
            SL_AbortDownloadProcess,
            SL_UploadDataToControllerStart,
            SL_StartReadTableDataFromFile,
            SL_ReadTableFromFileIsInProccess,
            SL_ReadTableFromFileDone,
            SL_ReadTableFromFileFailed,
            SL_StartTransmitTableDataToContoller,
            SL_TransmitingDataToControllerIsInProcess,
            SL_TransmitingDataToControllerDone,
            SL_TransmitingDataToControllerFailed,
            SL_UploadDataToControllerEnd,
            SL_RequestAbortUploadProcess,
            SL_ResumeUploadProcess,
            SL_AbortUploadProcess,
            SL_ProcessFinish,
            SAVE_LOAD_EVENTS_END,

            /// <summary>
            /// This range and the load-controller range below are each routed to their own helper.
            /// </summary>
            PING_PROCESS_EVENTS_START,
            PingOK,
            PingFailed,
            PingToAllControllersFinished,
            PING_PROCESS_EVENTS_END,

            LOAD_CONTROLLER_PROCESS_EVENTS_START,
            LoadControllerStart,
            LoadControllerDoneOK,
            LoadControllerFailed,
            LoadControllersProcessDone,
            LOAD_CONTROLLER_PROCESS_EVENTS_END,

            /// <summary>
            /// Members in this range are routed through RaiseRequestsEvents, the only path that
            /// forwards house, room and token.
            /// </summary>
            REQUEST_HANDLING_START,
            ErrExcutingRequest,
            REQUEST_HANDLING_END,

            /// <summary>
            /// These last three members lie after every range, so each is matched by a direct
            /// equality check in Raise_Event.
            /// </summary>
            BEFORE_PING_PROCESS_STARTS,
            BEFORE_LOADING_CONTROLLER_LAYOUT,
            AFTER_CACHING_TABLE

        }
        #endregion {Public Enums}
    }
}
