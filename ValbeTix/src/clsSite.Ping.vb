' Runs the controller search for a site and builds the site-wide dashboard row. The search walks
' the controller IDs held in m_objSearchList one node at a time through
' m_intPingTargetControllerID, while m_enumPingProcessState records the outcome of each step.
' PingController tries to reach the current target, and ControllerFound or ControllerNotFound
' reports the result through EventManagerObj. ControllerFound starts a background initialise task
' for each controller that answers and stores it in m_listControllersLoading.
' SimulateOfflineControllersPing follows the same path from files in OfflineFolder instead of live
' pings, and both routes finish in DonePing, which returns the site to idle.
Imports System.Collections.Concurrent
Imports System.IO
Imports System.Threading
Imports System.Threading.Tasks
Imports System.Xml
Imports System.Xml.Serialization
Imports AC2000_Breeder
Imports AC2000_Broiler
Imports Communication
Imports CSharpLibraries
Imports DeviceManager
Imports DevicesGroupsManager
Imports Newtonsoft.Json
Imports DalnoMex
Imports RSW2_Tables
Imports SelveMex

Partial Friend Class clsSite
    Implements IDisposable

#Region "Members"

#Region "Simulate Off-line controllers"

    ''' <summary>
    ''' Replaces live pinging with saved data: each numeric subfolder of OfflineFolder counts as one
    ''' offline controller, and Controllers.xml in that folder holds the protocol settings keyed by
    ''' controller number.
    ''' </summary>
    Private Sub SimulateOfflineControllersPing()
        Try
            ' OfflineFolder is joined directly with "Controllers.xml" further down, so it is
            ' expected to end with a path separator.
            Utilities.WriteLoggerFile("clsSite", "SimulateOfflineControllersPing", 0, 0, "OfflineFolder: " & OfflineFolder)

            Dim dirs() As String = Directory.GetDirectories(OfflineFolder)

            Dim lstOfflineControllers As New List(Of Integer)

            ' A folder whose name is not an integer is logged and skipped, so it adds nothing to
            ' the count that drives the loop below.
            For Each curControllerFolderFullPath In dirs
                Try
                    Dim curControllerFolder As String = Path.GetFileName(curControllerFolderFullPath)
                    Utilities.WriteLoggerFile("clsSite", "SimulateOfflineControllersPing", 0, 0, "controllerFolderNumber: " & curControllerFolder)

                    lstOfflineControllers.Add(Convert.ToInt32(curControllerFolder))
                Catch ex As Exception
                    Utilities.WriteErrorToFile("clsSite", "SimulateOfflineControllersPing", 0, 0, "Error curControllerFolderFullPath: " & ex.Message)
                End Try
            Next

            Dim serializer As XmlSerializer = Nothing
            ' If the serializer cannot be built it stays Nothing, the Deserialize call throws, and
            ' that catch leaves the dictionary as Nothing.
            Try
                serializer = New XmlSerializer(GetType(CSharpLibraries.SerializableDictionary(Of Integer, DeviceProtocolPreferences)))
            Catch ex As Exception
                Utilities.WriteErrorToFile("clsSite", "SimulateOfflineControllersPing", 0, 0, "Error serializer: " & ex.Message)
            End Try

            Dim dicOfflineControllersPreferences As CSharpLibraries.SerializableDictionary(Of Integer, DeviceProtocolPreferences) = Nothing
            Try
                Using fsOfflineControllers As FileStream = File.OpenRead(OfflineFolder & "Controllers.xml")
                    dicOfflineControllersPreferences = serializer.Deserialize(fsOfflineControllers)
                End Using

            Catch ex As Exception
                Utilities.WriteErrorToFile("clsSite", "SimulateOfflineControllersPing", 0, 0, "Error Dim dicOfflineControllersPreferences As CSharpLibraries.SerializableDictionary(Of Integer, DeviceProtocolPreferences): " & ex.Message)
            End Try

            ' In serial RTU mode only the first ID in the search list is simulated, and its
            ' settings are looked up by that ID. A missing key throws into the outer catch, so
            ' DonePing is not reached.
            If m_enumInterfaceConfiguration = eInterfaceConfiguration.SerialRTU Then

                m_intPingTargetControllerID = m_objSearchList.First
                m_structDeviceProtocolInfo = dicOfflineControllersPreferences(m_intPingTargetControllerID.Value)
                ControllerFound()
            Else
                ' Outside RTU mode, XML keys 1 up to the folder count are read in order while the
                ' search list is walked in step. Example: three folders and search list 5, 6, 7
                ' give controller 5 the settings under key 1, controller 6 those under key 2, and
                ' controller 7 those under key 3.
                m_intPingTargetControllerID = m_objSearchList.First
                For i As Integer = 1 To lstOfflineControllers.Count
                    If dicOfflineControllersPreferences.ContainsKey(i) Then
                        m_structDeviceProtocolInfo = dicOfflineControllersPreferences(i)
                        ControllerFound()
                    Else
                        Utilities.WriteErrorToFile("clsSite", "SimulateOfflineControllersPing", 0, 0, String.Format("Didn't find controller #{0} in off-line controllers XML file, skipping to next controller...", i))
                    End If

                    ' The loop ends early when the search list runs out, even if more XML keys
                    ' remain.
                    If m_intPingTargetControllerID.Next Is Nothing Then
                        Exit For
                    End If

                    m_intPingTargetControllerID = m_intPingTargetControllerID.Next
                Next

            End If

            DonePing()

        Catch ex As Exception
            Utilities.WriteErrorToFile("clsSite", "SimulateOfflineControllersPing", 0, 0, "Error simulating off-line controllers: " & ex.Message)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Moves the ping target to the next node in the search list and sets the state that tells the
    ''' caller whether to ping again. A Nothing target means the walk has not started yet.
    ''' </summary>
    Private Sub SetNextControllerIDToPingTo()

        ' If the controller isn't set, set it to the first one in the search list
        If m_intPingTargetControllerID Is Nothing Then
            m_intPingTargetControllerID = m_objSearchList.First
        Else
            If m_intPingTargetControllerID.Next Is Nothing Then
                ' Reached the last controller, and no next controller to check
                m_intPingTargetControllerID = Nothing
                ' At the end of the list the target is cleared, so the next call starts again from
                ' the first node.
                m_enumPingProcessState = PingControllersStates.PING_CONTROLLERS_DONE
                Exit Sub
            Else
                m_intPingTargetControllerID = m_intPingTargetControllerID.Next
            End If
        End If
        m_enumPingProcessState = PingControllersStates.PING_CONTROLLERS_SEARCH
    End Sub

    ''' <summary>
    ''' Pings the current target up to NumberOfPingsAttempt times. The result is left in
    ''' m_enumPingProcessState as FOUND or NOT_FOUND rather than returned, and
    ''' m_structDeviceProtocolInfo is updated when the ping succeeds.
    ''' </summary>
    Private Sub PingController()
        '// Sample Ping Process:
        '// First Send Ping Command To Specific Controller
        Dim boolResult As Boolean = False '// Declare and reset boolResult to False 

        '// Now we Send Ping Command To Communicator and look for response
        '// Define Local variable so we can chage it
        Dim intNumberOfPingsAttempt As Integer = NumberOfPingsAttempt
        Try
            ' Any manager left over from an earlier scan of this ID is stopped and removed before
            ' pinging, so each ping starts with no manager for that controller.
            If dicControllerManagers(m_intPingTargetControllerID.Value) IsNot Nothing Then
                StopController(m_intPingTargetControllerID.Value)
                dicControllerManagers.RemoveManager(m_intPingTargetControllerID.Value)
            End If
            WatchController(m_intPingTargetControllerID.Value)

            Utilities.WriteLoggerFile("clsSite", "PingController", 0, 0, "Ping to Controller: " & m_intPingTargetControllerID.Value, 0, config_set.DebugSet.LogScanProcess, True)

            ' Set Ping Protocol 
            m_structDeviceProtocolInfo.DeviceSubType = 1
            ' DeviceType begins each run at 0. After a successful Ping it is checked for 127 and
            ' against the big-endian list, so those checks see whatever that call left in the
            ' structure.
            m_structDeviceProtocolInfo.DeviceType = 0

            EventManagerObj.Raise_Event(clsEventsManager.Events.PING_UPDATE_EVENT, New clsHouseScan(m_intPingTargetControllerID.Value, eScanUpdateType.PING, eScanUpdateResult.IN_PROGRESS))
            ' The ID stays in the in-progress list for the whole run and is removed only on a
            ' controller reply. A run that fails or throws leaves it in the list.
            If Not m_objPingInProccesList.Contains(m_intPingTargetControllerID.Value) Then m_objPingInProccesList.Add(m_intPingTargetControllerID.Value)
            '// Attempt To Ping One Controller
            Do While intNumberOfPingsAttempt > 0

                ' Each attempt passes the protocol version, device type and endianness currently
                ' held in the shared structure.
                boolResult = m_objCommunication.MessageAssembly.Ping(m_intPingTargetControllerID.Value, m_structDeviceProtocolInfo.ProtocolVersion, m_structDeviceProtocolInfo.DeviceType, m_structDeviceProtocolInfo.IsBigEndian)

                If boolResult Then

                    If m_structDeviceProtocolInfo.DeviceType <> 127 Then
                        ' Response From Communicator Is Not 0 - that means the response is from the Controller
                        m_enumPingProcessState = PingControllersStates.PING_CONTROLLERS_FOUND

                        ' Check if controller responses as big endian:
                        If New List(Of Integer)({1, 2, 3, 4, 8, 30, 31, 32}).Contains(m_structDeviceProtocolInfo.DeviceType) Then
                            ' IsBigEndian is only ever set to True here. A True value left from an
                            ' earlier controller is never cleared in this method.
                            m_structDeviceProtocolInfo.IsBigEndian = True
                        End If

                        ' Setting the counter to 0 is how a successful reply leaves the retry
                        ' loop, with boolResult still True.
                        intNumberOfPingsAttempt = 0
                        If m_objPingInProccesList.Contains(m_intPingTargetControllerID.Value) Then m_objPingInProccesList.Remove(m_intPingTargetControllerID.Value)

                    Else
                        ' Received Response From Communicator
                        Utilities.WriteErrorToFile("clsSite", "PingController", 0, 0, "Ping to Controller: " & m_intPingTargetControllerID.Value & " Attempt # " & intNumberOfPingsAttempt.ToString & " Failed - Received Response From Communicator")
                        ' A reply from the communicator counts as a failed attempt. Clearing
                        ' boolResult matters: if this was the last attempt, the check after the
                        ' loop still marks the controller as not found.
                        boolResult = False
                        intNumberOfPingsAttempt -= 1
                        ' After every failed attempt the manager is torn down and the controller
                        ' is watched again, so the next attempt starts the same way as the first.
                        If dicControllerManagers(m_intPingTargetControllerID.Value) IsNot Nothing Then
                            StopController(m_intPingTargetControllerID.Value)
                            dicControllerManagers.RemoveManager(m_intPingTargetControllerID.Value)
                        End If
                        WatchController(m_intPingTargetControllerID.Value)

                    End If

                Else
                    Utilities.WriteErrorToFile("clsSite", "PingController", 0, 0, "Ping to Controller: " & m_intPingTargetControllerID.Value & " Attempt # " & intNumberOfPingsAttempt.ToString & " Failed")
                    intNumberOfPingsAttempt -= 1
                    If dicControllerManagers(m_intPingTargetControllerID.Value) IsNot Nothing Then
                        StopController(m_intPingTargetControllerID.Value)
                        dicControllerManagers.RemoveManager(m_intPingTargetControllerID.Value)
                    End If
                    WatchController(m_intPingTargetControllerID.Value)

                End If

            Loop

            ' When all attempts fail, a partial rescan repeats the teardown and re-watch once
            ' more. A full rescan skips that step.
            If Not boolResult Then
                m_enumPingProcessState = PingControllersStates.PING_CONTROLLERS_NOT_FOUND
                If Not IsFullReScan AndAlso m_intPingTargetControllerID IsNot Nothing Then
                    If dicControllerManagers(m_intPingTargetControllerID.Value) IsNot Nothing Then
                        StopController(m_intPingTargetControllerID.Value)
                        dicControllerManagers.RemoveManager(m_intPingTargetControllerID.Value)
                    End If
                    WatchController(m_intPingTargetControllerID.Value)

                End If
            End If

        Catch ex As Exception
            Utilities.WriteErrorToFile("clsSite", "PingController", 0, 0, ex.ToString)

            ' Any exception, including a missing target node, is treated as not found so the
            ' search can carry on.
            m_enumPingProcessState = PingControllersStates.PING_CONTROLLERS_NOT_FOUND

        End Try
    End Sub

    ''' <summary>
    ''' Callers check that dicControllerManagers holds an entry for the ID before calling, because
    ''' the Controller lookup here reads that entry without checking.
    ''' </summary>
    Private Sub StopController(controllerId As Integer)
        Dim controller As cController = dicControllerManagers(controllerId).Controller
        If controller IsNot Nothing Then
            controller.StopLoadControllerConfigDataThread()
        End If


    End Sub

    ''' <summary>
    ''' Handles a controller that answered a ping, either live or from the offline simulation. It
    ''' builds a manager from the current target ID and protocol info, announces the success, and
    ''' starts loading the controller's configuration on a background task.
    ''' </summary>
    Private Sub ControllerFound()

        ' Every found controller forces the global history interval to 10 minutes, and that value
        ' is then passed to the new manager.
        If config_set.global_set.HistoryUpdateIntervalsInMinutes <> 10 Then
            config_set.global_set.HistoryUpdateIntervalsInMinutes = 10
        End If

        Dim ControllerMgr As New clsControllerManager(m_intPingTargetControllerID.Value, m_objCommunication, m_structDeviceProtocolInfo, m_enumInterfaceConfiguration, config_set.global_set.HistoryUpdateIntervalsInMinutes)
        ' Handlers are attached before the initialise task starts, so events raised during
        ' initialisation already reach the site.
        RegisterControllerManagerEvents(ControllerMgr)

        Dim tokenReadControllersConfigData As New CancellationTokenSource()

        EventManagerObj.Raise_Event(clsEventsManager.Events.FORM_PING_SUCCESS, New List(Of Object) From {m_intPingTargetControllerID.Value, True, 0})
        EventManagerObj.Raise_Event(clsEventsManager.Events.PING_UPDATE_EVENT, New clsHouseScan(m_intPingTargetControllerID.Value, eScanUpdateType.PING, eScanUpdateResult.PASSED))
        ' The task's state argument is the controller ID, but the lambda does not use it. The
        ' lambda reads m_objGUIConfig and config_set when the task runs, not when it is queued.
        ' ControllerDoneInitHandle is called back when initialisation finishes.
        Dim tskReadControllersConfigData As Task = Task.Factory.StartNew(Sub(o) ControllerMgr.InitializeManager(New clsControllerManager.ControllerInitializeDoneCallBack(AddressOf ControllerDoneInitHandle), m_objGUIConfig.IsOfflineCommunication, config_set.comm_set.IsSaveToOffline), m_intPingTargetControllerID.Value, tokenReadControllersConfigData.Token)
        ' The task, its cancellation source and the manager are kept together under the controller
        ' ID, so a load can later be looked up and cancelled by ID.
        m_listControllersLoading.Add(m_intPingTargetControllerID.Value, New ControllerManagerContainer(tskReadControllersConfigData, tokenReadControllersConfigData, ControllerMgr))

        m_intHousesFound += 1

        ' Both a found and a not-found controller leave the state at IN_PROCESS.
        m_enumPingProcessState = PingControllersStates.PING_CONTROLLERS_IN_PROCESS

        Exit Sub

    End Sub

    ''' <summary>
    ''' UnregisterControllerManagerEvents removes these same fifteen handlers. An event added here
    ''' but not there would keep a discarded manager wired to this site.
    ''' </summary>
    Private Sub RegisterControllerManagerEvents(ControllerMgr As clsControllerManager)
        AddHandler ControllerMgr.ShowNotification, AddressOf ControllerShowNotificationEventHandler
        AddHandler ControllerMgr.AlarmsChanged, AddressOf ControllerAlarmsChangedEventHandler
        AddHandler ControllerMgr.OverviewStatusUpdated, AddressOf ControllerOverviewStatusUpdatedEventHandler
        AddHandler ControllerMgr.TempReminderMessage, AddressOf ControllerTempReminderStatusShowEventHandler
        AddHandler ControllerMgr.WarningMessage, AddressOf ControllerWarningStatusShowEventHandler
        AddHandler ControllerMgr.SendToAllStatus, AddressOf ControllerSendToAllStatusEventHandler
        AddHandler ControllerMgr.ClearTableFromCache, AddressOf ControllerClearTableFromCacheEventHandler
        AddHandler ControllerMgr.CheckSignatureAfterSendToAll, AddressOf ControllerCheckSignatureAfterSendToAllEventHandler
        AddHandler ControllerMgr.MenuUpdated, AddressOf ControllerMenuUpdatedEventHandler
        AddHandler ControllerMgr.TableEditModeEnded, AddressOf ControllerTableEditModeEndedEventHandler
        AddHandler ControllerMgr.SwitchesChanged, AddressOf ControllerSwitchesChangedEventHandler
        AddHandler ControllerMgr.SystemLockedOK, AddressOf ControllerSystemLockedOKEventHandler
        AddHandler ControllerMgr.SystemUnLockedOK, AddressOf ControllerSystemUnLockedOKEventHandler
        AddHandler ControllerMgr.ControllerLocked, AddressOf ControllerLockedEventHandler
        AddHandler ControllerMgr.UnitsChanged, AddressOf ControllerUnitsChangedEventHandler
    End Sub

    Private Sub UnregisterControllerManagerEvents(ControllerMgr As clsControllerManager)
        RemoveHandler ControllerMgr.ShowNotification, AddressOf ControllerShowNotificationEventHandler
        RemoveHandler ControllerMgr.AlarmsChanged, AddressOf ControllerAlarmsChangedEventHandler
        RemoveHandler ControllerMgr.OverviewStatusUpdated, AddressOf ControllerOverviewStatusUpdatedEventHandler
        RemoveHandler ControllerMgr.TempReminderMessage, AddressOf ControllerTempReminderStatusShowEventHandler
        RemoveHandler ControllerMgr.WarningMessage, AddressOf ControllerWarningStatusShowEventHandler
        RemoveHandler ControllerMgr.SendToAllStatus, AddressOf ControllerSendToAllStatusEventHandler
        RemoveHandler ControllerMgr.ClearTableFromCache, AddressOf ControllerClearTableFromCacheEventHandler
        RemoveHandler ControllerMgr.CheckSignatureAfterSendToAll, AddressOf ControllerCheckSignatureAfterSendToAllEventHandler
        RemoveHandler ControllerMgr.MenuUpdated, AddressOf ControllerMenuUpdatedEventHandler
        RemoveHandler ControllerMgr.TableEditModeEnded, AddressOf ControllerTableEditModeEndedEventHandler
        RemoveHandler ControllerMgr.SwitchesChanged, AddressOf ControllerSwitchesChangedEventHandler
        RemoveHandler ControllerMgr.SystemLockedOK, AddressOf ControllerSystemLockedOKEventHandler
        RemoveHandler ControllerMgr.SystemUnLockedOK, AddressOf ControllerSystemUnLockedOKEventHandler
        RemoveHandler ControllerMgr.ControllerLocked, AddressOf ControllerLockedEventHandler
        RemoveHandler ControllerMgr.UnitsChanged, AddressOf ControllerUnitsChangedEventHandler
    End Sub

    ''' <summary>
    ''' Handles a controller that never answered. It logs the ID with the CONTROLLER_NOT_FOUND code
    ''' and raises the scan and form failure events for the current target.
    ''' </summary>
    Private Sub ControllerNotFound()
        ' Sub To Handle Controller That Gets No Response On Ping
        Try
            ' A logging failure is caught separately, so the failure events below are still
            ' raised.
            Utilities.WriteErrorToFile("clsSite", "ControllerNotFound", m_intPingTargetControllerID.Value, 0, "NOT FOUND", 0, False, "", Nothing, RNBL_ERRORS_CODES.CONTROLLER_NOT_FOUND)
        Catch ex As Exception
            Utilities.WriteErrorToFile("clsSite", "ControllerNotFound", 0, 0, ex.ToString())
        End Try

        ' The target node must still be set here, because its value is read again outside the Try.
        EventManagerObj.Raise_Event(clsEventsManager.Events.PING_UPDATE_EVENT, New clsHouseScan(m_intPingTargetControllerID.Value, eScanUpdateType.PING, eScanUpdateResult.FAILED, eScanUpdateMessage.CONTROLLER_NOT_FOUND))
        EventManagerObj.Raise_Event(clsEventsManager.Events.FORM_PING_FAILED, New List(Of Object) From {m_intPingTargetControllerID.Value, True})

        m_enumPingProcessState = PingControllersStates.PING_CONTROLLERS_IN_PROCESS

    End Sub

    ''' <summary>
    ''' Ends a search pass, whether it finished or was aborted, by raising the idle event and
    ''' marking both the search and the ping process as done.
    ''' </summary>
    Private Sub DonePing()
        Try
            ' m_boolStopSearchProcess only adds an abort line to the log; the closing steps are
            ' the same either way.
            If m_boolStopSearchProcess Then
                Utilities.WriteLoggerFile("", "", 0, 0, "SEARCH PROCESS      A B O R T E D!!", 0, True, True, "", False, True)
            End If
            EventManagerObj.Raise_Event(clsEventsManager.Events.PING_CONTROLLERS_IDLE)

            m_enumSreachProcessState = SearchProcessStates.ENDED
            m_enumPingProcessState = PingControllersStates.PING_CONTROLLERS_IDLE

        Catch ex As Exception
            ' The catch sets the same two states, so an exception thrown by an idle-event handler
            ' still leaves the search ended and the ping process idle.
            m_enumPingProcessState = PingControllersStates.PING_CONTROLLERS_IDLE
            m_enumSreachProcessState = SearchProcessStates.ENDED

            Utilities.WriteErrorToFile("clsSite", "DonePing", 0, 0, ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Records which room numbers of a manager still have dashboard loading in progress, keyed by
    ''' controller number.
    ''' </summary>
    Private Sub AddRoomsToCurrentDashboardLoadingDictionary(RoomManager As clsRoomsManager)
        Dim newList As New List(Of Integer)
        For Each room In RoomManager.Rooms.Values
            newList.Add(room.RoomNumber)
        Next
        ' TryAdd leaves an existing entry for the same controller number untouched, so calling
        ' again for a controller does not replace its room list.
        m_dicMgrsRoomsDashboardInProcess.TryAdd(RoomManager.ControllerNumber, newList)

    End Sub

    ''' <summary>
    ''' Builds one global dashboard row from the per-house rows. Only the columns listed in
    ''' lstGlobalColumns are filled, in that list's order, and the per-house alarm percentages are
    ''' updated as a side effect.
    ''' </summary>
    Private Sub FillGlobalDashboard()
        Dim drGlobal As DataRow = m_objWebAppsDataHandler.dtGlobalData.NewRow()

        For Each curColumn As String In m_objWebAppsDataHandler.lstGlobalColumns
            Try
                ' A column name that is not a DashboardGlobalFields member makes Enum.Parse throw.
                ' The catch below logs it and moves on to the next column.
                Select Case CType([Enum].Parse(GetType(DashboardGlobalFields), curColumn), DashboardGlobalFields)

                    ' The total is the sum of active rooms over all houses, with DBNull houses
                    ' skipped. Example: houses with 4 and 6 active rooms give 10.
                    Case DashboardGlobalFields.TOTAL_CONTROLLERS
                        Dim intTotalControllers As Integer = 0
                        For Each curHouse As DataRow In m_objWebAppsDataHandler.dtHousesData.Rows
                            If Not IsDBNull(curHouse(DashboardHouseFields.NUMBER_OF_ACTIVE_ROOMS.ToString)) Then
                                intTotalControllers += curHouse(DashboardHouseFields.NUMBER_OF_ACTIVE_ROOMS.ToString)
                            End If
                        Next
                        drGlobal(curColumn) = intTotalControllers

                    Case DashboardGlobalFields.PERCENT_CONTROLLERS_IN_ALARM
                        ' This reads two values already placed in drGlobal, so it gives a number
                        ' only when both columns come before it in lstGlobalColumns. Example: 3 in
                        ' alarm out of 10 gives 30.
                        drGlobal(curColumn) = drGlobal(DashboardGlobalFields.NUMBER_CONTROLLERS_IN_ALARM.ToString) / drGlobal(DashboardGlobalFields.TOTAL_CONTROLLERS.ToString) * 100

                    Case DashboardGlobalFields.NUMBER_CONTROLLERS_IN_ALARM
                        Dim intNumberOfControllerInAlarm As Integer = 0
                        For Each curHouse As DataRow In m_objWebAppsDataHandler.dtHousesData.Rows
                            If Not IsDBNull(curHouse(DashboardHouseFields.NUMBER_OF_ROOMS_IN_ALARM.ToString)) Then
                                intNumberOfControllerInAlarm += curHouse(DashboardHouseFields.NUMBER_OF_ROOMS_IN_ALARM.ToString)
                            End If
                        Next
                        drGlobal(curColumn) = intNumberOfControllerInAlarm

                        For Each curHouse As DataRow In m_objWebAppsDataHandler.dtHousesData.Rows
                            If Not IsDBNull(curHouse(DashboardHouseFields.NUMBER_OF_ACTIVE_ROOMS.ToString)) Then
                                ' This tests the site-wide alarm count, not the house's own count.
                                ' When no room anywhere is in alarm, every house with an
                                ' active-room count gets "N/A".
                                If intNumberOfControllerInAlarm = 0 Then
                                    curHouse(DashboardHouseFields.PERCENT_ROOMS_IN_ALARM.ToString) = "N/A"
                                Else
                                    ' The house percentage is the share of its own active rooms
                                    ' in alarm. Example: 1 of its 4 rooms in alarm gives 25. If
                                    ' this house's alarm count is DBNull, CInt throws and the
                                    ' remaining houses are skipped.
                                    curHouse(DashboardHouseFields.PERCENT_ROOMS_IN_ALARM.ToString) = (CInt(curHouse(DashboardHouseFields.NUMBER_OF_ROOMS_IN_ALARM.ToString)) / CInt(curHouse(DashboardHouseFields.NUMBER_OF_ACTIVE_ROOMS.ToString)) * 100)
                                End If
                            End If
                        Next


                    Case Else ' Shouldn't get here
                        Utilities.WriteLoggerFile("clsSite", "FillGlobalDashboard", 0, 0, String.Format("[WEB] Site is missing case for dashboard field '{0}'.", curColumn))

                End Select

            Catch ex As Exception
                Utilities.WriteErrorToFile("clsSite", "FillGlobalDashboard", 0, 0, ex.ToString)
            End Try
        Next

        ' Units are added after all listed columns are filled and before the row joins
        ' dtGlobalData, so the added row already carries them.
        AddGlobalUnitsToDashboard(drGlobal)

        m_objWebAppsDataHandler.dtGlobalData.Rows.Add(drGlobal)

    End Sub


#End Region


End Class
