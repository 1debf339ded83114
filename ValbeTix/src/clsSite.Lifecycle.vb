' Runs the site's controller lifecycle. Simulation starts each controller manager's initialization
' on its own task and records it in m_listControllersLoading. ControllerDoneInitHandle is the
' completion callback: it registers a manager that loaded, or unhooks one that failed, and then
' removes the loading entry. NotifyRequestApplicant returns results from m_dsDataForGUI to the
' request queue, or raises notifications, and resets the queue's in-process flag on every path.
' The file also builds the in-memory web dashboard tables, resets state before a rescan and
' disposes the site's tasks, tables, timers and managers.
Option Explicit On

Imports System.IO
Imports System.Threading
Imports Communication
Imports System.Linq
Imports System.Runtime.InteropServices
Imports ValbeTix.Languages
Imports DalnoMex

Partial Class clsSite
    Implements IDisposable

#Region "Members"

    ''' <summary>
    ''' Used for processing notifications for RN and BL
    ''' </summary>
    ''' <remarks>Do not need context since it is for 1 tablet only so the red led is showing on the tablet only</remarks>
    Public Event ShowNotification As ShowNotificationEventHandler
#End Region
    ''' <summary>
    ''' Creates MasterSignature file
    ''' </summary>
    ''' <param name="prmMasterDBFilePath"></param>
    ''' <param name="prmMasterDBSignature"></param>
    ''' <remarks>Created so we can classify which set of history for specific controller</remarks>
    Private Sub CreateControllerMasterSignatureFile(ByVal prmMasterDBFilePath As String, ByVal prmMasterDBSignature As String)
        ' The file is written only when it does not already exist, so an existing signature is
        ' never overwritten. Write failures are logged and not rethrown, so callers cannot tell
        ' whether the file was created.
        Dim filepath As String = ""
        filepath = Path.Combine(prmMasterDBFilePath, DB_MASTER_SIGNATURE_FILE_NAME)
        If Not File.Exists(filepath) Then
            Try
                WriteLoggerFile("HistoryTableManager", "CreateControllerMasterSignatureFile", 0, 0, String.Format("Create File: {0}", prmMasterDBFilePath), 0, True, True, "", False, True, "", True)
                File.WriteAllText(filepath, prmMasterDBSignature)
            Catch ex As Exception
                WriteErrorToFile("HistoryTableManager", "CreateControllerMasterSignatureFile", 0, 0, ex.ToString, 0, False, "", Nothing, 0, Nothing)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Each controller's history reader starts before the shared updater. The updater is optional
    ''' and is skipped when the field is Nothing.
    ''' </summary>
    Private Sub startControllersHistoryTablesManager()
        For Each ctrlr As cController In dicControllerManagers.LstControllers
            ctrlr.StartHistoryReaderManager()
        Next
        If Not IsNothing(historyDataUpdaterManagerObj) Then
            historyDataUpdaterManagerObj.StartManager()
        End If
    End Sub
#Region "Search Farm"
    ''' <summary>
    ''' The count is passed as an Object to RunThread, so simulation runs on a background thread and
    ''' the caller returns at once.
    ''' </summary>
    Public Sub SimulateControllers(ByVal NumberofControllers As Integer)
        RunThread(AddressOf HandleSimulateControllers, NumberofControllers)
    End Sub
    Private Sub HandleSimulateControllers(ByVal NumberofControllers As Integer)
        ' Controller numbers run from 1 to the given count. A count of zero or less creates
        ' nothing, but the wait for loading controllers below still runs.
        For ControllerNumber As Integer = 1 To NumberofControllers
            Dim tmpCntrl As clsControllerManager

            ' Protocol is assigned through With without being created, so
            ' DeviceProtocolPreferences must be a value type; every simulated controller gets
            ' these same fixed settings.
            Dim Protocol As DeviceProtocolPreferences
            With Protocol
                .DeviceType = 666
                .DeviceSubType = 1
                .IsBigEndian = False
                .ProtocolVersion = 0
            End With
            ' This overwrites the site-wide global setting, not a local copy, so every later
            ' reader of the history interval sees 10 minutes.
            If config_set.global_set.HistoryUpdateIntervalsInMinutes <> 10 Then
                config_set.global_set.HistoryUpdateIntervalsInMinutes = 10
            End If
            tmpCntrl = New clsControllerManager(ControllerNumber, m_objCommunication, Protocol, m_enumInterfaceConfiguration, config_set.global_set.HistoryUpdateIntervalsInMinutes)
            Dim _taskCancellation As CancellationTokenSource = New CancellationTokenSource()
            ' Initialization runs on its own task, with ControllerDoneInitHandle as the completion
            ' callback. The token only stops the task if it is cancelled before it starts; the
            ' lambda never checks it. Exceptions from InitializeManager are logged under the name
            ' CreateNewFoundControllerMgr.
            Dim _initTask As Task = Task.Factory.StartNew(New Action(
                Sub()
                    Try
                        tmpCntrl.InitializeManager(New clsControllerManager.ControllerInitializeDoneCallBack(AddressOf ControllerDoneInitHandle), m_objGUIConfig.IsOfflineCommunication, config_set.comm_set.IsSaveToOffline)
                    Catch ex As Exception
                        WriteLoggerFile("clsSite", "CreateNewFoundControllerMgr", tmpCntrl.Controller.ControlNumber, 0, String.Format("Failed initializing controller's manager"))
                    End Try
                End Sub), _taskCancellation.Token)
            ' The key is the plain controller number, which is the key ControllerDoneInitHandle
            ' uses for non-room managers when it removes the entry.
            m_listControllersLoading.Add(ControllerNumber, New ControllerManagerContainer(_initTask, _taskCancellation, tmpCntrl))
            m_intHousesFound += 1
            ' The scan-done event reports the house as found right away, before its initialization
            ' task has finished.
            EventManagerObj.Raise_Event(DalnoMex.clsEventsManager.Events.OnHouseScanDone, New List(Of Object)({ControllerNumber, True, 0}), 0, Nothing, 0)

            ' The scan report names the controller simulated in this pass of the loop.
            EventManagerObj.Raise_Event(DalnoMex.clsEventsManager.Events.OnHouseScan, New clsHouseScan(ControllerNumber, eScanUpdateType.PING, eScanUpdateResult.PASSED, eScanUpdateMessage.NONE, String.Empty, ""), 0, Nothing, 0)
        Next
        ' Runs only after every simulated controller has been queued for initialization.
        WaitForSiteControllersToLoad()
    End Sub
#End Region
    ''' <summary>
    ''' Completion callback passed to InitializeManager, so it may run on the initialization task's
    ''' thread. Rooms are added to the rooms manager stored under their controller's number.
    ''' Non-room managers are added to the dictionary and the history updater. Both kinds then leave
    ''' the loading list. Any exception, including a failed cast, is caught and logged by message
    ''' only.
    ''' </summary>
    Private Sub ControllerDoneInitHandle(ControllerManager As clsControllerManager, ControllerLoadedSuccessfuly As Boolean)
        Try
            Dim RoomIdentifier As Integer
            If ControllerManager.IsRoom Then 'room 
                If ControllerLoadedSuccessfuly Then
                    ' The dictionary entry for the controller number must already be a
                    ' clsRoomsManager; otherwise the cast throws and the outer Catch logs it.
                    CType(dicControllerManagers.Item(ControllerManager.ControllerNumber), clsRoomsManager).AddNewRoom(ControllerManager.RoomNumber, ControllerManager)
                    WriteLoggerFile("clsSite", "ControllerDoneInitHandle", ControllerManager.ControllerNumber, 0, "Successfully initialized controller's manager of room #" & ControllerManager.RoomNumber, 0, True, False, "", False, False, "", False)
                Else
                    WriteErrorToFile("clsSite", "ControllerDoneInitHandle", ControllerManager.ControllerNumber, 0, "Failed initializing controller's manager of room #" & ControllerManager.RoomNumber, 0, False, "", Nothing, 0, Nothing)
                End If
                ' Rooms are tracked under a composite key: controller 3, room 2 gives 3 * 1000 + 2
                ' = 3002. Keys stay distinct only while room numbers are below 1000.
                RoomIdentifier = ControllerManager.ControllerNumber * 1000 + ControllerManager.RoomNumber
                If m_listControllersLoading.ContainsKey(RoomIdentifier) Then
                    RemoveLoadingController(RoomIdentifier)
                Else
                    ' When no entry matches, the event is only logged. The room number is appended
                    ' straight after the identifier, so 3002 with room 2 is written as "identifier
                    ' = 30022".
                    WriteLoggerFile("clsSite", "ControllerDoneInitHandle", ControllerManager.ControllerNumber, 0, String.Format("identifier = {0}", RoomIdentifier) & ControllerManager.RoomNumber, 0, True, False, "", False, False, "", False)
                End If
            Else 'it is not a room
                If ControllerLoadedSuccessfuly Then
                    ' A manager already registered under this number is kept and not replaced; the
                    ' history updater still receives the new one.
                    If dicControllerManagers.Item(ControllerManager.ControllerNumber) Is Nothing Then
                        dicControllerManagers.AddManager(ControllerManager.ControllerNumber, ControllerManager)
                    End If
                    If Not IsNothing(historyDataUpdaterManagerObj) Then
                        historyDataUpdaterManagerObj.AddController(ControllerManager)
                    End If
                    WriteLoggerFile("clsSite", "ControllerDoneInitHandle", ControllerManager.ControllerNumber, 0, "Successfully initialized controller's manager", 0, True, False, "", False, False, "", False)
                Else
                    ' A manager that failed is unhooked from the site's handlers so it raises
                    ' nothing further into the site.
                    UnregisterControllerManagerEvents(ControllerManager)
                    WriteErrorToFile("clsSite", "ControllerDoneInitHandle", ControllerManager.ControllerNumber, 0, "Failed initializing controller's manager", 0, False, "", Nothing, 0, Nothing)
                End If
                ' The loading entry is removed whether initialization succeeded or failed, so a
                ' failed controller does not stay in the loading list.
                If m_listControllersLoading.ContainsKey(ControllerManager.ControllerNumber) Then
                    RemoveLoadingController(ControllerManager.ControllerNumber)
                Else
                    WriteLoggerFile("clsSite", "ControllerDoneInitHandle", ControllerManager.ControllerNumber, 0, String.Format("identifier = {0}", ControllerManager.ControllerNumber) & ControllerManager.RoomNumber, 0, True, False, "", False, False, "", False)
                End If
            End If
        Catch ex As Exception
            WriteErrorToFile("clsSite", "ControllerDoneInitHandle", 0, 0, ex.Message, 0, False, "", Nothing, 0, Nothing)
        End Try
    End Sub
#Region "Constructor and initialize"
    ''' <summary>
    ''' Reset drops tables and schema from the data set and the data table, while Clear on the
    ''' errors table removes only its rows and keeps its columns.
    ''' </summary>
    Private Sub InitializeGUIDataObject()
        m_dsDataForGUI.Reset()
        m_dtErrorsForGUI.Clear()
        m_dtDataForGUI.Reset()
    End Sub
    ''' <summary>
    ''' Has two modes. With no message, it attaches the metadata and error tables and returns the
    ''' data set for the request kind, or raises an error event when errors exist. With a message,
    ''' it raises ShowNotification for the request's first property. The queue's in-process flag is
    ''' reset at the end in both modes.
    ''' </summary>
    Private Sub NotifyRequestApplicant(ByVal Request As clsRNBLEngine.RNBLRequest, ByVal Result As eRNBLResult, Optional ByVal dtMetaData As DataTable = Nothing, Optional ByVal notificationMessage As String = Nothing, Optional ByVal notificationType As NotificationType = NotificationType.NT_MESSAGE)
        If String.IsNullOrEmpty(notificationMessage) Then
            If dtMetaData IsNot Nothing Then
                Try
                    ' The metadata table is always named MDT, so the GUI can find it by that name.
                    dtMetaData.TableName = "MDT"
                Catch ex As Exception
                    WriteErrorToFile("clsSite", "RaiseDataReadyEvent", 0, 0, "AAA==>" & ex.ToString, 0, False, "", Nothing, 0, Nothing)
                End Try
                ' Copies are added because a DataTable can belong to only one DataSet. The
                ' metadata table is added only when the errors table is absent, so it is attached
                ' once per reset of the data set.
                If m_dsDataForGUI.Tables.Contains(m_dtErrorsForGUI.TableName) = False Then
                    m_dsDataForGUI.Tables.AddRange({m_dtErrorsForGUI.Copy(), dtMetaData.Copy()})
                End If
            End If
            SyncLock m_dsDataForGUI
                ' Same check as above, done under a lock so that concurrent callers add the errors
                ' table only once.
                If m_dsDataForGUI.Tables.Contains(m_dtErrorsForGUI.TableName) = False Then
                    m_dsDataForGUI.Tables.Add(m_dtErrorsForGUI.Copy())
                End If
            End SyncLock
            ' An empty errors table means success. Request kinds other than the three listed get
            ' no reply, but the in-process flag is still reset.
            If m_dtErrorsForGUI.Rows.Count = 0 Then
                Try
                    If Request.Callback IsNot Nothing Then
                        WriteLoggerFile("clsSite", "NotifyRequestApplicant", 0, 0, String.Format("[Request Kind: '{0}']", Request.Kind.ToString), 0, config_set.DebugSet.LogRequestsHandling, False, "", False, True, "", False)
                        Select Case Request.Kind
                            Case clsRNBLEngine.eRequestKind.Search, clsRNBLEngine.eRequestKind.SearchRange
                                RequestQueue.ReturnRequest(Request, Result, New Object() {m_dsDataForGUI})
                            Case clsRNBLEngine.eRequestKind.SiteControllersInfo
                                ' The reply carries the request ID, the value of the first
                                ' property and the live house-status dictionary itself.
                                RequestQueue.ReturnRequest(Request, Result, New Object() {Request.ID, Request.Properties.First.Value, m_dicHousesStatuses})
                            Case clsRNBLEngine.eRequestKind.ControllersMenuLayout
                                RequestQueue.ReturnRequest(Request, Result, New Object() {m_objRequestReturn})
                        End Select
                    End If
                Catch ex As Exception
                    WriteErrorToFile("clsSite", "RaiseDataReadyEvent", 0, 0, ex.ToString, 0, False, "", Nothing, 0, Nothing)
                End Try
            Else
                ' Errors go to the GUI as an event carrying the whole data set and the request's
                ' token, not through the queue callback.
                EventManagerObj.Raise_Event(DalnoMex.clsEventsManager.Events.OnRNBLReportError, m_dsDataForGUI, 0, Request.TokenID, 0) ' Sending back error messages table to GUI
            End If
        ElseIf Not Request Is Nothing Then
            ' House and room come from Properties(0), so a notification requires the request to
            ' carry at least one property.
            Select Case notificationType
                Case NotificationType.NT_MESSAGE
                    RaiseEvent ShowNotification(Request.Properties(0).HouseNumber, Request.Properties(0).RoomNumber, Request.TokenID, notificationMessage, eNotificationType.NT_Message)
                Case NotificationType.NT_WARNING
                    RaiseEvent ShowNotification(Request.Properties(0).HouseNumber, Request.Properties(0).RoomNumber, Request.TokenID, notificationMessage, eNotificationType.NT_Warning)
                Case NotificationType.NT_ERROR
                    RaiseEvent ShowNotification(Request.Properties(0).HouseNumber, Request.Properties(0).RoomNumber, Request.TokenID, notificationMessage, eNotificationType.NT_Error)
            End Select
        End If
        ' Reached on every path, even when the request is Nothing, so the queue can move on to its
        ' next request.
        RequestQueue.ResetInProcessFlag("NotifyRequestApplicant")
    End Sub
    Private Sub InitializeHouseStatusesDictionary()
        ' Statuses are rebuilt from scratch from the managers currently held, so controllers that
        ' are no longer held drop out.
        m_dicHousesStatuses.Clear()
        For Each mngr As clsControllerManager In dicControllerManagers.LstManagers
            m_dicHousesStatuses.Add(mngr.ControllerNumber, mngr.Status)
            If m_listRemovedControllers.Contains(mngr.ControllerNumber) Then ' if controller was removed and reconnected we can remove it from the dead controllers list.
                m_listRemovedControllers.Remove(mngr.ControllerNumber)
            End If
        Next
    End Sub
    Private Sub RunThread(ByVal ThreadSub As System.Threading.ParameterizedThreadStart, ByVal Parameter As Object)
        ' Only the most recent thread is kept. A thread started earlier keeps running and is
        ' not joined. The search thread and the requests worker both start threads here, so each
        ' starts the thread it made, not whichever the field holds by then.
        Dim objThread As New System.Threading.Thread(ThreadSub)
        objThread.IsBackground = True
        m_objThread = objThread
        objThread.Start(Parameter)
    End Sub
    Private Sub RegisterForEvents()
        ' A new events manager replaces any previous one, and its handlers are attached to the new
        ' instance.
        EventManagerObj = New DalnoMex.clsEventsManager
        AddHandler EventManagerObj.ConnectionFailor, AddressOf HandleCommunicationErrors
        AddHandler EventManagerObj.StopHousesScan, AddressOf HandleRequestToStopSearch
        AddHandler m_objRequestQueue.NewRequest, AddressOf HandleNewRequests
        AddHandler RestartMainScreenProcess, AddressOf RestartMainScreenFunc
    End Sub
    Public Sub SetClassMainMembersToThereDefaults()
        Try

            ' Creates the dictionary on first use, so the loop below always has a collection to
            ' walk.
            If dicControllerManagers Is Nothing Then
                dicControllerManagers = New clsMngIns_ControllersManagerDictionary
            End If

            WriteLoggerFile("clsSite", "ClearAll", 0, 0, "  ", 0, True, False, "", False, False, "", False)
            m_boolStopSearchProcess = False
            ' On a full rescan, each controller's config loading is stopped before the
            ' dictionary is emptied; a shutdown keeps the managers for Dispose to dispose.
            If IsFullReScan Then
                For Each mngr As cController In dicControllerManagers.LstControllers
                    mngr.StopLoadControllerConfigDataThread()
                Next
                If Not m_boolApplicationEndRequest Then dicControllerManagers.Clear()
            End If
            If m_boolApplicationEndRequest = False Then
                m_boolApplicationEndRequest = False
            End If
        Catch ex As Exception
            WriteErrorToFile("clsSite", "SetClassMainMembersToThereDefaults", 0, 0, ex.ToString, 0, False, "", Nothing, 0, Nothing)
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Holds one controller that is still loading: its initialization task, that task's
    ''' cancellation source, its manager and the local time it was queued.
    ''' </summary>
    Private Class ControllerManagerContainer
        Public InitTask As Task
        Public TaskCancellation As CancellationTokenSource
        Public InitTime As DateTime
        Public Manager As clsControllerManager

        Public Sub New(Task As Task, TaskCancellation As CancellationTokenSource, ControllerManager As clsControllerManager)
            Me.InitTask = Task
            Me.TaskCancellation = TaskCancellation
            Me.Manager = ControllerManager
            Me.InitTime = DateTime.Now
        End Sub

    End Class
#Region "WebApps Data"

    ''' <summary>
    ''' Handler that stores data needed for the web apps (reader) in memory
    ''' </summary>
    ''' <remarks></remarks>
    Private Class WebAppsDataHandler
        ''' <summary>
        ''' The four tables start empty. PrepareWebDashboardTables gives them their columns.
        ''' </summary>
        Public dtHousesData As DataTable = New DataTable
        Public dtGlobalData As DataTable = New DataTable
        Public dtAlarms As DataTable = New DataTable
        Public dtUnitTypes As DataTable = New DataTable
        Public lstHousesColumns As List(Of String)
        Public lstGlobalColumns As List(Of String)
        Public lstAlarmsColumns As List(Of String)
        Public UnitsHolder As UnitsHolder

        ''' <summary>
        ''' The handler's own tables are added, not copies. A DataTable can belong to only one
        ''' DataSet, so once exported, a later call fails, logs the error and returns Nothing.
        ''' </summary>
        Public Function ExportToDataSet() As DataSet
            Try
                Dim _Ds As New DataSet("Web Info")

                ' Each table is renamed to its dashboard name on every export, whatever name it
                ' had before.
                dtHousesData.TableName = WEBDASH_TABLENAME_HOUSES
                _Ds.Tables.Add(dtHousesData)

                dtGlobalData.TableName = WEBDASH_TABLENAME_GLOBAL
                _Ds.Tables.Add(dtGlobalData)

                dtAlarms.TableName = WEBDASH_TABLENAME_ALARMS
                _Ds.Tables.Add(dtAlarms)

                dtUnitTypes.TableName = WEBDASH_TABLENAME_UNITTYPES
                _Ds.Tables.Add(dtUnitTypes)

                Return _Ds
            Catch ex As Exception
                WriteErrorToFile("clsSite", "ExportToDataSet", 0, 0, ex.Message, 0, False, "", Nothing, 0, Nothing)
                Return Nothing
            End Try
        End Function
    End Class

    ''' <summary>
    ''' Creates web data tables
    ''' </summary>
    ''' <remarks></remarks>
    Private Function PrepareWebDashboardTables() As Boolean
        ' A new handler replaces any previous one, so the dashboard tables are rebuilt empty each
        ' time. Column names come from the enum member names. A name repeated across enums in one
        ' table would make Columns.Add throw, and that exception is not caught here.
        m_objWebAppsDataHandler = New WebAppsDataHandler
        m_objWebAppsDataHandler.lstHousesColumns = System.Enum.GetNames(GetType(DashboardHouseFields)).ToList
        m_objWebAppsDataHandler.lstGlobalColumns = System.Enum.GetNames(GetType(DashboardGlobalFields)).ToList
        m_objWebAppsDataHandler.lstAlarmsColumns = System.Enum.GetNames(GetType(DashboardAlarmFields)).ToList

        'building houses datatable
        m_objWebAppsDataHandler.dtHousesData.Columns.Add(WEBDASH_HOUSENUMBER_FIELD)
        ' House and room number come first, ahead of the enum fields added below, so those two are
        ' the houses table's first columns.
        m_objWebAppsDataHandler.dtHousesData.Columns.Add(WEBDASH_ROOMNUMBER_FIELD)
        ' The dashboard data uses these fixed metric units, whatever units a controller reports
        ' in.
        m_objWebAppsDataHandler.UnitsHolder = New UnitsHolder(LengthUnits.Milimeter, PressureUnits.mBar,
                                                              TempUnits.Celsius, WeightUnits.Kilogram,
                                                              CapcityUnits.M3H, VolumeUnits.LiterPerHour)

        ' preparing fields from the house table
        For Each element In m_objWebAppsDataHandler.lstHousesColumns
            m_objWebAppsDataHandler.dtHousesData.Columns.Add(element)
        Next

        ' preparing fields from the global table
        For Each element In m_objWebAppsDataHandler.lstGlobalColumns
            m_objWebAppsDataHandler.dtGlobalData.Columns.Add(element)
        Next

        ' preparing fields from the alarms table
        For Each element In m_objWebAppsDataHandler.lstAlarmsColumns
            m_objWebAppsDataHandler.dtAlarms.Columns.Add(element)
        Next

        ' preparing fields for the main screen unit
        For Each _element In System.Enum.GetNames(GetType(ControllerMainScreenUnits))
            ' The global table gets a column for each main screen unit after the global fields, so
            ' it holds both sets of columns.
            m_objWebAppsDataHandler.dtGlobalData.Columns.Add(_element)
        Next


        Return True
    End Function
#End Region
    ''' <summary>
    ''' House statuses are cleared only on a full rescan; a partial rescan keeps the statuses of
    ''' houses it does not touch. IsInScanProcess is set through the class name, so every controller
    ''' manager sees it.
    ''' </summary>
    Public Sub ClearDataBeforeReScanFarm(Optional ByVal isFullRescan As Boolean = True)
        If isFullRescan Then
            m_dicHousesStatuses.Clear()
        End If
        clsControllerManager.IsInScanProcess = True
        IsSearchInProcess = False
        m_boolFullRescan = isFullRescan
    End Sub
    Public Sub SetHouseNumbersToScan(ByVal HouseNumbersToScan As List(Of Integer))
        ' The caller's list is stored by reference, so later changes the caller makes to it are
        ' seen here.
        m_objPingInProccesList = HouseNumbersToScan
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Managed resources are released here, and finalization is suppressed because that work is
        ' already done.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The flag makes repeated calls do nothing after the first.
        If Not m_disposed Then
            ' The idle loop ends on m_disposed; its task must have ended before it is disposed.
            m_disposed = True
            If disposing Then
                LanguageControl?.Dispose()
                m_dtDataForGUI?.Dispose()
                m_dtErrorsForGUI?.Dispose()
                m_dsDataForGUI?.Dispose()
                m_objRequestQueue?.Dispose()
                m_mainRequestTask?.Dispose()
                m_dtUnitTypes?.Dispose()
                ' Waiting first matters because Task.Dispose throws unless the task has completed;
                ' this blocks until the idle loop notices m_disposed.
                m_objMainScreenIdleTask?.Wait()
                m_objMainScreenIdleTask?.Dispose()
                ' The timer is stopped before it is disposed, so it starts no new ticks meanwhile.
                m_objCommandsRequestsWatchDogTimer?.Stop()
                m_objCommandsRequestsWatchDogTimer?.Dispose()
                m_objBoomButtonCancelToken?.Dispose()
                m_objBackMenuReadTask?.Dispose()
                m_objBackMenuReadCancelToken?.Dispose()
                m_objMainScreenRequestsManagerToken?.Dispose()
                ' Managers are disposed last. On application end,
                ' SetClassMainMembersToThereDefaults leaves the dictionary filled, so the managers
                ' are still here to dispose.
                For Each mngr As clsControllerManager In dicControllerManagers.LstManagers
                    mngr.Dispose()
                Next
            End If
        End If
    End Sub
End Class
