''' <summary>
''' Gives the program one place to raise its notifications: a caller passes an Events value, and
''' optionally a payload, to Raise_Event, and each handler attached to the matching .NET event is
''' called. Raise_Event sorts the value either by single value or by the numeric range between a
''' group's _START and _END markers, and hands it to a private Raise method that maps it to exactly
''' one event. Many enum names are aliases that hold another member's value, so they reach that
''' member's event. The class holds no state, and a value with no case raises nothing. Handlers run
''' synchronously on the calling thread.
''' </summary>
Public Class clsEventsManager
    ''' <summary>
    ''' Members without an explicit value number on from the one before, starting at 0, so each
    ''' group's members lie strictly between its START and END markers. A new member must be
    ''' inserted between its group's markers, or the range cases in Raise_Event will not route it.
    ''' </summary>
    Public Enum Events
        ApplicationEndRequest
        AbortControllerTableReading
        StopHousesScan
        ChangeLoadControllerTableToUIState
        ShowAlarm
        ''' <summary>
        ''' Raise_Event has no case for this value, so raising it calls no handler.
        ''' </summary>
        CountdownTimerExpire
        'COMMUNICATION EVENTS
        '=========================
        COMMUNICATION_EVENTS_START
        ''' <summary>
        ''' For example, ProtocolError gets 11 and the markers get 6 and 13. So Raise_Event's range
        ''' 6 To 13 sends it to RaiseCommunicationEvents, which raises ProtocolError.
        ''' </summary>
        NetworkFailor
        ''' <summary>
        ''' Routed to the CommunicationRecovered event, not to the NetworkRecovered event of the
        ''' same name.
        ''' </summary>
        NetworkRecovered
        DisconnectRequestByUser
        ''' <summary>
        ''' Handled exactly like DisconnectRequestByUser and raises the same event.
        ''' </summary>
        Disconnect
        ProtocolError
        ConnectionFailor
        ''' <summary>
        ''' The markers fall inside their own inclusive range, but the group's Raise method has no
        ''' case for them, so they raise nothing.
        ''' </summary>
        COMMUNICATION_EVENTS_END
        '=========================
        'COMMUNICATOR EVENTS
        COMMUNICATOR_EVENTS_START
        ''' <summary>
        ''' There is no range case for the COMMUNICATOR markers, so this value works only because
        ''' Raise_Event matches it singly.
        ''' </summary>
        RequestToDisconnect
        COMMUNICATOR_EVENTS_END
        'PROGRESSBAR EVENTS
        '=========================
        PROGRESSBAR_EVENTS_START
        BlockReceived
        UpdateProgressBar
        SetProgressBarMaxValue
        DisplayBlocksBar
        DBBlockReceived
        FreezeRNPBytesReceiveEventHandler
        ResumeRNPBytesReceiveEventHandler
        PROGRESSBAR_EVENTS_END
        'COLLECT EVENTS
        '=========================
        COLLECT_EVENTS_START
        AbortCollectingProcess
        TableCollectStart
        TableCollectDone
        CollectSaveToDatabseStart
        CollectSaveToDatabseDone
        CollectSaveToFileStart
        CollectSaveToFileProgress
        CollectSaveToFileDone
        CollectUploadStart
        CollectUploadDone
        HouseCollectDone
        CollectProcessFinished
        CollectError
        FreezeCollectProgressbarUpdate
        ResumeCollectProgressbarUpdate
        ''' <summary>
        ''' History_Table_Read_Finished is an alias of this value and reaches the same event.
        ''' </summary>
        DoneReadingHistoryTable
        COLLECT_EVENTS_END
        'SAVE AND LOAD EVENTS
        '=========================
        SAVE_LOAD_EVENTS_START
        SL_ProcessStart
        SL_DownloadDataFromControllerStart
        SL_StartReadTable
        SL_ReadTableFromControllerIsInProccess
        SL_ReadTableDone
        SL_ReadTableFromControllerFailed
        SL_StartSaveTableDataToFile
        SL_SaveingToFileIsInProcess
        SL_DownloadDataFromControllerEnd
        SL_RequestAbortDownloadProcess
        SL_ResumeDownloadProcess
        SL_AbortDownloadProcess
        SL_UploadDataToControllerStart
        SL_StartReadTableDataFromFile
        SL_ReadTableFromFileIsInProccess
        SL_ReadTableFromFileDone
        SL_ReadTableFromFileFailed
        SL_StartTransmitTableDataToContoller
        SL_TransmitingDataToControllerIsInProcess
        SL_TransmitingDataToControllerDone
        SL_TransmitingDataToControllerFailed
        SL_UploadDataToControllerEnd
        SL_RequestAbortUploadProcess
        SL_ResumeUploadProcess
        SL_AbortUploadProcess
        SL_ProcessFinish
        SAVE_LOAD_EVENTS_END
        'PING PROCESS EVENTS
        '=========================
        PING_PROCESS_EVENTS_START
        PingOK
        PingFailed
        PingToAllControllersFinished
        PING_PROCESS_EVENTS_END
        'LOAD CONTROLLERS PROCESS EVENTS
        '=========================
        LOAD_CONTROLLER_PROCESS_EVENTS_START
        LoadControllerStart
        LoadControllerDoneOK
        LoadControllerFailed
        LoadControllersProcessDone
        LOAD_CONTROLLER_PROCESS_EVENTS_END
        'REQUEST HANDLING EVENTS
        '========================
        REQUEST_HANDLING_START
        ''' <summary>
        ''' The only value whose handler also receives the HouseNumber, RoomNumber and TokenID
        ''' arguments of Raise_Event.
        ''' </summary>
        ErrExcutingRequest
        REQUEST_HANDLING_END


        'OTHER
        '=======
        BEFORE_PING_PROCESS_STARTS
        ''' <summary>
        ''' BEFORE_PING_PROCESS_STARTS and the members up to SITE_CONTROLLERS_INFO_PROGRESS each
        ''' have their own case in Raise_Event, so they need no markers.
        ''' </summary>
        BEFORE_LOADING_CONTROLLER_LAYOUT
        AFTER_CACHING_TABLE
        ''' <summary>
        ''' Raises ScanProgress, and the eight aliases declared under it reach the same event.
        ''' </summary>
        SCAN_PROGRESS
        ''' <summary>
        ''' This value and its four aliases are written to the log, with the calling member's name,
        ''' before the notification is raised.
        ''' </summary>
        COLD_START_NOTIFICATION
        DISCONNECTION_COMPLETE_NOTIFICATION
        SITE_CONTROLLERS_INFO_PROGRESS
        ' Raised when a controller's history tables are all updated; EventParam is its number.
        SetHistoryTable
        ' No listener in this program: raised values that are dropped.
        AbortSearchingTimerReset
        ''' <summary>
        ''' These three also have no case in Raise_Event, so raising them calls no handler.
        ''' </summary>
        CancelSiteCommandsRequests
        OnRNBLReportError
        UpdateSystemLoadingFinishState
        ' Names that callers in other parts use for the cold start they request.
        CombinedRawDataEvent = COLD_START_NOTIFICATION
        ReloadController_Event = COLD_START_NOTIFICATION
        COLD_START = COLD_START_NOTIFICATION
        ' A factory-defaults change is a cold start of that controller.
        RestartAllFansTimers = COLD_START_NOTIFICATION
        ' Names the engine raises for the event it means (payloads as that event takes them).
        Alarm = ShowAlarm
        History_Table_Read_Finished = DoneReadingHistoryTable
        FORM_PING_SUCCESS = PingOK
        ''' <summary>
        ''' Reaches the PingOK handlers with EventParam unchanged, as do FORM_PING_SUCCESS and
        ''' UpdateConnectionMultiMonitor.
        ''' </summary>
        OnHouseScanDone = PingOK
        UpdateConnectionMultiMonitor = PingOK
        FORM_PING_FAILED = PingFailed
        PING_CONTROLLERS_IDLE = PingToAllControllersFinished
        Notify_Gateway_Controller_Is_Ready = LoadControllerDoneOK
        FAILED_TO_LOAD_CONTROLLER = LoadControllerFailed
        ''' <summary>
        ''' Raises LoadControllersProcessDone, which takes no argument, so EventParam is dropped.
        ''' </summary>
        FINISH_INITIALIZE_COMPONENTS = LoadControllersProcessDone
        INITIALIZING_CLEAR_THINGS = BEFORE_PING_PROCESS_STARTS
        ''' <summary>
        ''' Raises AfterCachingTable with EventParam.
        ''' </summary>
        INIT_CACHE_PERCENT_CHANGED = AFTER_CACHING_TABLE
        ' A clsHouseScan progress report.
        AllControllersScanProgress = SCAN_PROGRESS
        Update_ScanProgress = SCAN_PROGRESS
        CONTROLLER_SCAN_UPDATE = SCAN_PROGRESS
        DEVICE_SCAN_UPDATE_STATUS = SCAN_PROGRESS
        HOUSE_SCAN = SCAN_PROGRESS
        PING_UPDATE_EVENT = SCAN_PROGRESS
        OnHouseScan = SCAN_PROGRESS
        AddHouse = SCAN_PROGRESS
    End Enum

    Public Event AbortControllerTableReading()
    Public Event StopHousesScan()
    Public Event ApplicationEndRequest()
    ''' <summary>
    ''' Receives EventParam exactly as the caller passed it.
    ''' </summary>
    Public Event ChangeLoadControllerTableToUIState(NewState As Object)
    'COMMUNICATION EVENTS
    '======================
    Public Event RequestToDisconnect()
    ''' <summary>
    ''' Raised for Events.NetworkRecovered.
    ''' </summary>
    Public Event CommunicationRecovered()
    Public Event NetworkFailor(FailorData As Object)
    Public Event NetworkRecovered()
    ''' <summary>
    ''' EventParam is converted to Integer when raised: Nothing arrives as 0, and a value that
    ''' cannot convert throws InvalidCastException back to the caller of Raise_Event.
    ''' </summary>
    Public Event BlockReceived(BlockNumber As Integer)
    Public Event DBBlockReceived(BlockData As Object)
    Public Event UpdateProgressBar(ProgressBarUpdateData As Object)
    ''' <summary>
    ''' Gets the same Integer conversion of EventParam as BlockReceived.
    ''' </summary>
    Public Event SetProgressBarMaxValue(MaxValue As Integer)
    Public Event FreezeRNPBytesReceiveEventHandler()
    Public Event ResumeRNPBytesReceiveEventHandler()
    Public Event DisplayBlocksBar()
    ''' <summary>
    ''' Raised for both Events.DisconnectRequestByUser and Events.Disconnect.
    ''' </summary>
    Public Event DisconnectRequestByUser()
    'COLLECT EVENTS
    '================
    Public Event AbortCollectingProcess()
    Public Event TableCollectStart(TableInfo As Object)
    Public Event TableCollectDone(TableInfo As Object)
    Public Event CollectSaveToDatabseStart()
    Public Event CollectSaveToDatabseDone()
    ''' <summary>
    ''' Gets the same Integer conversion of EventParam as BlockReceived.
    ''' </summary>
    Public Event HouseCollectDone(HouseID As Integer)
    Public Event CollectSaveToFileStart(Info As Object)
    Public Event CollectSaveToFileDone(Info As Object)
    Public Event CollectSaveToFileProgress(Info As Object)
    Public Event CollectUploadStart(Info As Object)
    Public Event CollectUploadDone(Info As Object)
    Public Event CollectProcessFinished()
    Public Event CollectError(ErrorInfo As Object)
    Public Event ProtocolError(objProtocolError As Object)
    Public Event ConnectionFailor(FailorInfo As Object)
    ''' <summary>
    ''' Raised for Events.ShowAlarm and its alias Alarm, with no payload.
    ''' </summary>
    Public Event ShowAlarm()
    Public Event FreezeCollectProgressbarUpdate()
    Public Event ResumeCollectProgressbarUpdate()
    Public Event DoneReadingHistoryTable(ControllerNumber As Integer)
    ''' <summary>
    ''' Raised by Events.SetHistoryTable, whose EventParam is converted to Integer.
    ''' </summary>
    Public Event DoneUpdatingControllerHistoryTables(ControllerNumber As Integer)
    ' SAVE OR LOAD EVENTS
    '=======================
    Public Event SL_ProcessStart()
    Public Event SL_DownloadDataFromControllerStart(GUIInfo As Object)
    Public Event SL_StartReadTable(GUIInfo As Object)
    Public Event SL_ReadTableFromControllerIsInProccess()
    Public Event SL_ReadTableDone(GUIInfo As Object)
    Public Event SL_ReadTableFromControllerFailed(GUIInfo As Object)
    Public Event SL_StartSaveTableDataToFile(GUIInfo As Object)
    Public Event SL_SaveingToFileIsInProcess()
    Public Event SL_RequestAbortDownloadProcess()
    Public Event SL_ResumeDownloadProcess()
    Public Event SL_AbortDownloadProcess()
    Public Event SL_DownloadDataFromControllerEnd(GUIInfo As Object)
    Public Event SL_UploadDataToControllerStart(GUIInfo As Object)
    Public Event SL_StartReadTableDataFromFile(GUIInfo As Object)
    Public Event SL_ReadTableFromFileIsInProccess()
    Public Event SL_ReadTableFromFileDone(GUIInfo As Object)
    Public Event SL_ReadTableFromFileFailed(GUIInfo As Object)
    Public Event SL_StartTransmitTableDataToContoller(GUIInfo As Object)
    Public Event SL_TransmitingDataToControllerIsInProcess()
    Public Event SL_TransmitingDataToControllerDone(GUIInfo As Object)
    Public Event SL_TransmitingDataToControllerFailed(GUIInfo As Object)
    Public Event SL_UploadDataToControllerEnd(GUIInfo As Object)
    Public Event SL_ProcessFinish()
    Public Event SL_RequestAbortUploadProcess()
    Public Event SL_ResumeUploadProcess()
    Public Event SL_AbortUploadProcess()
    ' PING EVENTS
    '=========================
    Public Event PingOK(PingOKData As Object)
    Public Event PingFailed(PingOKData As Object)
    Public Event PingToAllControllersFinished(PingOKData As Object)
    ' LOAD CONTROLERS PROCESS EVENTS
    '=========================
    'POSSIBLE UPON  FIRST CONNECTION OR WHEN USER WANTS TO UPDATE CONTROLLERS ON SITE
    Public Event LoadControllerStart(HouseNumber As Integer)
    ''' <summary>
    ''' EventParam must be a ControllerInfo or Nothing; any other object fails the cast when the
    ''' event is raised.
    ''' </summary>
    Public Event LoadControllerDoneOK(ControllerInfo As ControllerInfo)
    ''' <summary>
    ''' Raised for SCAN_PROGRESS and each of its aliases, with EventParam unchanged.
    ''' </summary>
    Public Event ScanProgress(EventParam As Object)
    ''' <summary>
    ''' Gets the same Integer conversion of EventParam as LoadControllerStart.
    ''' </summary>
    Public Event LoadControllerFailed(HouseNumber As Integer)
    Public Event LoadControllersProcessDone()
    ' REQUEST HANDLING EVENTS
    '==========================
    Public Event ErrExcutingRequest(HouseNumber As Integer, RoomNumber As Integer, TokenID As String, Data As Object)
    ' OTHERS EVENTS
    '==============
    Public Event BeforeSearchRange()
    Public Event BeforeLoadingControllerLayout()
    Public Event AfterCachingTable(EventParam As Object)
    Public Event LoadProgress(EventParam As Object)
    ''' <summary>
    ''' Raised for COLD_START_NOTIFICATION and its four aliases, after a log line.
    ''' </summary>
    Public Event ColdStartNotification(EventParam As Object)
    Public Event DisconnectionCompleteNotification(EventParam As Object)
    Public Event SiteControllersInfoProgress(EventParam As Object)

    ''' <summary>
    ''' Maps RequestedEvent to one event and raises it, returning when every handler has run; an
    ''' exception in a handler propagates out of this call. HouseNumber, TokenID and RoomNumber are
    ''' read only for request-handling values. memberName is filled by the compiler with the
    ''' caller's member name, unless the caller passes it, and only the cold-start path uses it.
    ''' </summary>
    Public Sub Raise_Event(RequestedEvent As Events, Optional EventParam As Object = Nothing, Optional HouseNumber As Integer = 0, Optional TokenID As String = Nothing, Optional RoomNumber As Integer = 0, <System.Runtime.CompilerServices.CallerMemberName> Optional ByVal memberName As String = Nothing)

        ' Select Case takes the first matching case, so the single values above are tested before
        ' the ranges; no range contains any of them.
        Select Case RequestedEvent

            Case Is = Events.AbortControllerTableReading
                RaiseEvent AbortControllerTableReading()

            Case Is = Events.StopHousesScan
                RaiseEvent StopHousesScan()

            Case Is = Events.ApplicationEndRequest
                RaiseEvent ApplicationEndRequest()

            Case Is = Events.ChangeLoadControllerTableToUIState
                RaiseEvent ChangeLoadControllerTableToUIState(EventParam)

            Case Is = Events.ShowAlarm
                RaiseEvent ShowAlarm()

            ' This value lies in the COMMUNICATOR group, which has no range case, so this single
            ' case is its only route.
            Case Is = Events.RequestToDisconnect
                RaiseEvent RequestToDisconnect()

            ' The range is inclusive and compares numeric values, so any alias whose value falls
            ' inside it is routed here too.
            Case Events.COMMUNICATION_EVENTS_START To Events.COMMUNICATION_EVENTS_END
                'COMMUNICATION EVENTS
                '=======================
                RaiseCommunicationEvents(RequestedEvent, EventParam)
            Case Events.PROGRESSBAR_EVENTS_START To Events.PROGRESSBAR_EVENTS_END
                'PROGRESSBAR EVENTS
                '=========================
                RaiseProgressBarEvents(RequestedEvent, EventParam)
            Case Events.COLLECT_EVENTS_START To Events.COLLECT_EVENTS_END
                'COLLECT EVENTS
                '=========================
                RaiseCollectEvents(RequestedEvent, EventParam)
            Case Events.SAVE_LOAD_EVENTS_START To Events.SAVE_LOAD_EVENTS_END
                'SAVE AND LOAD EVENTS
                '=======================
                RaiseSaveAndLoadEvents(RequestedEvent, EventParam)
            Case Events.PING_PROCESS_EVENTS_START To Events.PING_PROCESS_EVENTS_END
                'PING PROCESS EVENTS
                '==============================
                RaisePingEvents(RequestedEvent, EventParam)
            Case Events.LOAD_CONTROLLER_PROCESS_EVENTS_START To Events.LOAD_CONTROLLER_PROCESS_EVENTS_END
                'LOAD CONTROLLER EVENTS
                '======================================
                RaiseLoadControllersEvents(RequestedEvent, EventParam)
            ' Only this branch forwards the extra Raise_Event arguments; a caller that omits them
            ' sends 0, 0 and Nothing.
            Case Events.REQUEST_HANDLING_START To Events.REQUEST_HANDLING_END
                'REQUEST HANDLING EVENTS 
                '======================================
                RaiseRequestsEvents(HouseNumber, RoomNumber, TokenID, RequestedEvent, EventParam)
            ' Each single-value case also matches every alias declared with that value.
            Case Events.BEFORE_PING_PROCESS_STARTS
                'OTHER EVENTS
                '======================
                RaiseBeforeSearchRangeEvent()
            Case Events.BEFORE_LOADING_CONTROLLER_LAYOUT
                RaiseBeforeLoadingControllerLayoutEvent()
            Case Events.AFTER_CACHING_TABLE
                RaiseAfterCachingTableEvent(EventParam)
            Case Events.SCAN_PROGRESS
                RaiseScanProgressEvent(EventParam)
            Case Events.COLD_START_NOTIFICATION
                ' Passes the compiler-supplied caller name so the log shows who requested the cold
                ' start.
                RaiseColdStartNotificationEvent(EventParam, memberName)
            Case Events.DISCONNECTION_COMPLETE_NOTIFICATION
                RaiseDisconnectionCompleteNotificationEvent(EventParam)
            Case Events.SITE_CONTROLLERS_INFO_PROGRESS
                RaiseSiteControllersInfoProgressEvent(EventParam)
            Case Events.SetHistoryTable
                ' EventParam is converted to Integer here, so Nothing becomes 0 and a non-numeric
                ' value throws InvalidCastException.
                RaiseEvent DoneUpdatingControllerHistoryTables(EventParam)
        End Select

    End Sub
    ''' <summary>
    ''' Receives only values in the COMMUNICATION range. Values with no case, such as the two
    ''' markers, fall through silently.
    ''' </summary>
    Private Sub RaiseCommunicationEvents(ByVal RequestedEvent As Events, EventParam As Object)
        'COMMUNICATION EVENTS
        '======================
        Select Case RequestedEvent

            Case Is = Events.NetworkRecovered
                RaiseEvent CommunicationRecovered()

            Case Is = Events.NetworkFailor
                RaiseEvent NetworkFailor(EventParam)

            ' Matches either listed value, so a user request and a plain Disconnect both reach the
            ' same handlers.
            Case Is = Events.DisconnectRequestByUser, Events.Disconnect
                RaiseEvent DisconnectRequestByUser()

            Case Is = Events.ProtocolError
                RaiseEvent ProtocolError(EventParam)

            Case Is = Events.ConnectionFailor
                RaiseEvent ConnectionFailor(EventParam)

        End Select
    End Sub
    ''' <summary>
    ''' Receives only values in the PROGRESSBAR range. Events without a parameter ignore EventParam.
    ''' </summary>
    Private Sub RaiseProgressBarEvents(ByVal RequestedEvent As Events, EventParam As Object)
        'PROGRESSBAR EVENTS
        '=========================
        Select Case RequestedEvent

            Case Is = Events.BlockReceived
                ' EventParam is converted to the event's Integer parameter at this point.
                RaiseEvent BlockReceived(EventParam)

            Case Is = Events.DBBlockReceived
                RaiseEvent DBBlockReceived(EventParam)

            Case Is = Events.UpdateProgressBar
                RaiseEvent UpdateProgressBar(EventParam)

            Case Is = Events.SetProgressBarMaxValue
                ' Same Integer conversion of EventParam as for BlockReceived.
                RaiseEvent SetProgressBarMaxValue(EventParam)

            Case Is = Events.FreezeRNPBytesReceiveEventHandler
                RaiseEvent FreezeRNPBytesReceiveEventHandler()

            Case Is = Events.ResumeRNPBytesReceiveEventHandler
                RaiseEvent ResumeRNPBytesReceiveEventHandler()

            Case Is = Events.DisplayBlocksBar
                RaiseEvent DisplayBlocksBar()


        End Select
    End Sub
    ''' <summary>
    ''' Receives only COLLECT-range values. A value without a case, such as a marker, raises
    ''' nothing.
    ''' </summary>
    Private Sub RaiseCollectEvents(ByVal RequestedEvent As Events, EventParam As Object)
        'COLLECT EVENTS
        '=========================
        Select Case RequestedEvent

            Case Is = Events.TableCollectDone
                RaiseEvent TableCollectDone(EventParam)

            Case Is = Events.TableCollectStart
                RaiseEvent TableCollectStart(EventParam)

            Case Is = Events.AbortCollectingProcess
                RaiseEvent AbortCollectingProcess()

            Case Is = Events.CollectSaveToFileStart
                RaiseEvent CollectSaveToFileStart(EventParam)

            Case Is = Events.CollectUploadStart
                RaiseEvent CollectUploadStart(EventParam)

            Case Is = Events.CollectUploadDone
                RaiseEvent CollectUploadDone(EventParam)

            Case Is = Events.CollectSaveToFileProgress
                RaiseEvent CollectSaveToFileProgress(EventParam)

            Case Is = Events.CollectSaveToFileDone
                RaiseEvent CollectSaveToFileDone(EventParam)

            Case Is = Events.CollectProcessFinished
                RaiseEvent CollectProcessFinished()

            Case Is = Events.HouseCollectDone
                ' EventParam is converted to the Integer HouseID here.
                RaiseEvent HouseCollectDone(EventParam)

            Case Is = Events.CollectError
                RaiseEvent CollectError(EventParam)

            Case Is = Events.CollectSaveToDatabseStart
                RaiseEvent CollectSaveToDatabseStart()

            Case Is = Events.CollectSaveToDatabseDone
                RaiseEvent CollectSaveToDatabseDone()

            Case Is = Events.FreezeCollectProgressbarUpdate
                RaiseEvent FreezeCollectProgressbarUpdate()

            Case Is = Events.ResumeCollectProgressbarUpdate
                RaiseEvent ResumeCollectProgressbarUpdate()

            Case Is = Events.DoneReadingHistoryTable
                ' EventParam is the controller's number; Nothing arrives as 0.
                RaiseEvent DoneReadingHistoryTable(EventParam)

        End Select
    End Sub

    ''' <summary>
    ''' Receives only SAVE_LOAD-range values. Cases whose event takes no argument drop EventParam,
    ''' and the GUIInfo events receive it unchanged.
    ''' </summary>
    Private Sub RaiseSaveAndLoadEvents(ByVal RequestedEvent As Events, EventParam As Object)
        'SAVE AND LOAD EVENTS
        '=========================
        Select Case RequestedEvent
            Case Is = Events.SL_ProcessStart
                RaiseEvent SL_ProcessStart()
            Case Is = Events.SL_DownloadDataFromControllerStart
                RaiseEvent SL_DownloadDataFromControllerStart(EventParam)
            Case Is = Events.SL_StartReadTable
                RaiseEvent SL_StartReadTable(EventParam)
            Case Is = Events.SL_ReadTableFromControllerIsInProccess
                RaiseEvent SL_ReadTableFromControllerIsInProccess()
            Case Is = Events.SL_ReadTableDone
                RaiseEvent SL_ReadTableDone(EventParam)
            Case Is = Events.SL_ReadTableFromControllerFailed
                RaiseEvent SL_ReadTableFromControllerFailed(EventParam)
            Case Is = Events.SL_StartSaveTableDataToFile
                RaiseEvent SL_StartSaveTableDataToFile(EventParam)
            Case Is = Events.SL_SaveingToFileIsInProcess
                RaiseEvent SL_SaveingToFileIsInProcess()
            Case Is = Events.SL_DownloadDataFromControllerEnd
                RaiseEvent SL_DownloadDataFromControllerEnd(EventParam)
            Case Is = Events.SL_RequestAbortDownloadProcess
                RaiseEvent SL_RequestAbortDownloadProcess()
            Case Is = Events.SL_ResumeDownloadProcess
                RaiseEvent SL_ResumeDownloadProcess()
            Case Is = Events.SL_AbortDownloadProcess
                RaiseEvent SL_AbortDownloadProcess()
            Case Is = Events.SL_UploadDataToControllerStart
                RaiseEvent SL_UploadDataToControllerStart(EventParam)
            Case Is = Events.SL_StartReadTableDataFromFile
                RaiseEvent SL_StartReadTableDataFromFile(EventParam)
            Case Is = Events.SL_ReadTableFromFileIsInProccess
                RaiseEvent SL_ReadTableFromFileIsInProccess()
            Case Is = Events.SL_ReadTableFromFileDone
                RaiseEvent SL_ReadTableFromFileDone(EventParam)
            Case Is = Events.SL_ReadTableFromFileFailed
                RaiseEvent SL_ReadTableFromFileFailed(EventParam)
            Case Is = Events.SL_StartTransmitTableDataToContoller
                RaiseEvent SL_StartTransmitTableDataToContoller(EventParam)
            Case Is = Events.SL_TransmitingDataToControllerIsInProcess
                RaiseEvent SL_TransmitingDataToControllerIsInProcess()
            Case Is = Events.SL_TransmitingDataToControllerDone
                RaiseEvent SL_TransmitingDataToControllerDone(EventParam)
            Case Is = Events.SL_TransmitingDataToControllerFailed
                RaiseEvent SL_TransmitingDataToControllerFailed(EventParam)
            Case Is = Events.SL_UploadDataToControllerEnd
                RaiseEvent SL_UploadDataToControllerEnd(EventParam)
            Case Is = Events.SL_RequestAbortUploadProcess
                RaiseEvent SL_RequestAbortUploadProcess()
            Case Is = Events.SL_ResumeUploadProcess
                RaiseEvent SL_ResumeUploadProcess()
            Case Is = Events.SL_AbortUploadProcess
                RaiseEvent SL_AbortUploadProcess()
            Case Is = Events.SL_ProcessFinish
                RaiseEvent SL_ProcessFinish()

        End Select
    End Sub
    Private Sub RaiseLoadProgressEvent(EventParam As Object)
        RaiseEvent LoadProgress(EventParam)
    End Sub
    ''' <summary>
    ''' Writes a log entry before raising, so the entry exists even if a handler throws.
    ''' </summary>
    Private Sub RaiseColdStartNotificationEvent(EventParam As Object, callerMemberName As String)
        ' The thread id recorded is the one on which the ColdStartNotification handlers will run,
        ' since RaiseEvent calls them synchronously.
        Utilities.WriteLoggerFile(String.Format("{0}", callerMemberName), "RaiseColdStartNotificationEvent", 0, 0, String.Format("COLD_START was requested. Notification is raised.Thread id: {0}.", Threading.Thread.CurrentThread.ManagedThreadId), 0, True, False, "", False, False, "")
        RaiseEvent ColdStartNotification(EventParam)
    End Sub
    Private Sub RaiseDisconnectionCompleteNotificationEvent(EventParam As Object)
        ' Logs under the class's own name rather than the caller's, since this path gets no caller
        ' name.
        Utilities.WriteLoggerFile("clsEventsManager", "RaiseDisconnectionCompleteNotificationEvent", 0, 0, String.Format("DisconnectionCompleteNotification was raised.Thread id: {0}.", Threading.Thread.CurrentThread.ManagedThreadId), 0, True, False, "", False, False, "")
        RaiseEvent DisconnectionCompleteNotification(EventParam)
    End Sub
    Private Sub RaiseScanProgressEvent(EventParam As Object)
        RaiseEvent ScanProgress(EventParam)
    End Sub
    Private Sub RaiseSiteControllersInfoProgressEvent(EventParam As Object)
        RaiseEvent SiteControllersInfoProgress(EventParam)
    End Sub
    ''' <summary>
    ''' Receives only PING-range values, including the PingOK and PingFailed aliases, and passes
    ''' EventParam unchanged.
    ''' </summary>
    Private Sub RaisePingEvents(ByVal RequestedEvent As Events, EventParam As Object)
        'PING PROCESS EVENTS
        '============================
        Select Case RequestedEvent

            Case Is = Events.PingOK
                RaiseEvent PingOK(EventParam)

            Case Is = Events.PingFailed
                RaiseEvent PingFailed(EventParam)

            Case Is = Events.PingToAllControllersFinished
                RaiseEvent PingToAllControllersFinished(EventParam)


        End Select
    End Sub
    ''' <summary>
    ''' Receives only LOAD_CONTROLLER-range values. Three cases convert EventParam to the type their
    ''' event declares.
    ''' </summary>
    Private Sub RaiseLoadControllersEvents(ByVal RequestedEvent As Events, EventParam As Object)
        'LOAD CONTROLLER EVENTS
        '==================================
        Select Case RequestedEvent

            Case Is = Events.LoadControllerStart
                ' EventParam is converted to the Integer HouseNumber; a value that cannot convert
                ' throws back to the caller.
                RaiseEvent LoadControllerStart(EventParam)

            Case Is = Events.LoadControllerDoneOK
                ' EventParam is cast to ControllerInfo here, so it must be that type or Nothing.
                RaiseEvent LoadControllerDoneOK(EventParam)

            Case Is = Events.LoadControllerFailed
                RaiseEvent LoadControllerFailed(EventParam)

            Case Is = Events.LoadControllersProcessDone
                RaiseEvent LoadControllersProcessDone()

        End Select
    End Sub
    'OTHER EVENTS
    '===============
    Private Sub RaiseRequestsEvents(HouseNumber As Integer, RoomNumber As Integer, TokenID As String, ByVal RequestedEvent As Events, EventParam As Object)
        ' Only ErrExcutingRequest has a case, so the REQUEST_HANDLING markers reach here and raise
        ' nothing.
        Select Case RequestedEvent

            Case Is = Events.ErrExcutingRequest
                ' Argument order differs from this method's parameters: TokenID comes before Data,
                ' and RoomNumber follows HouseNumber.
                RaiseEvent ErrExcutingRequest(HouseNumber, RoomNumber, TokenID, EventParam)

        End Select
    End Sub

    Private Sub RaiseBeforeSearchRangeEvent()
        RaiseEvent BeforeSearchRange()
    End Sub
    Private Sub RaiseBeforeLoadingControllerLayoutEvent()
        RaiseEvent BeforeLoadingControllerLayout()
    End Sub
    Private Sub RaiseAfterCachingTableEvent(EventParam As Object)
        ' EventParam is passed on unchanged for AFTER_CACHING_TABLE and its alias
        ' INIT_CACHE_PERCENT_CHANGED.
        RaiseEvent AfterCachingTable(EventParam)
    End Sub
End Class
