' Runs the per-controller polling loops for alarms, the full main screen and the fast main screen,
' each as a state machine that repeats a Select on its own state field until the field reaches
' IDLE. Helper methods move the field forward, and in the wait states the controller's read call
' returns the next state itself. Each loop holds its own lock, so concurrent calls for the same
' loop run one after another. For the ROM-based protocol, a watchdog timer is restarted on every
' main screen read; RaiseColdStartEventDueNoMainScreenRequests disposes that timer and raises a
' reload event. Switch changes read during the fast main screen are forwarded through
' OnSwitchesChanged only when they differ from the last list sent.
Imports System.Threading
Imports DalnoMex
Imports DalnoMex.clsEventsManager
Imports DalnoMex.Utilities

Partial Public Class clsControllerManager
    Implements IDisposable


    ''' <summary>
    ''' Sets READ_ALARM itself, so callers need no prior state. A successful pass takes two turns:
    ''' READ_ALARM runs ReadAlarms, which leaves READ_ALARM_OK or IDLE, then READ_ALARM_OK runs
    ''' CheckAlarm, which leaves IDLE. The lock keeps two callers from sharing the alarm fields.
    ''' </summary>
    Protected Sub ReadAlarmsThread(<Runtime.CompilerServices.CallerMemberName> Optional ByVal memberName As String = Nothing)

        SyncLock m_objAlarmsLock
            Try

                WriteLoggerFile(NameOf(clsControllerManager), NameOf(ReadAlarmsThread), 0, 0, String.Format("Called function: {0}.", memberName), 0, config_set.DebugSet.LogRequestsHandling)

                m_enumSettingModeState = SettingModeState.READ_ALARM
                Do Until m_enumSettingModeState = SettingModeState.IDLE
                    Select Case m_enumSettingModeState
                        Case SettingModeState.READ_ALARM
                            ReadAlarms()

                        Case SettingModeState.READ_ALARM_OK
                            CheckAlarm()

                    End Select
                Loop

            Catch ex As Exception
                ' An exception thrown from CheckAlarm lands here and ends the loop, because the
                ' Try encloses the whole Do loop.
                WriteErrorToFile(NameOf(clsControllerManager), NameOf(ReadAlarmsThread), 0, 0, ex.Message)
            End Try
        End SyncLock
    End Sub
#Region "Read Alarm Functions"
    ''' <summary>
    ''' Leaves the state at READ_ALARM_OK only when an alarm object was obtained. A missing
    ''' controller, an empty result, a False reply or an exception all leave IDLE, so
    ''' ReadAlarmsThread stops without calling CheckAlarm.
    ''' </summary>
    Private Sub ReadAlarms()
        Dim response As Boolean

        ' IN_PROCESS marks the read as under way until one of the branches below sets its outcome.
        m_enumSettingModeState = SettingModeState.IN_PROCESS

        If Not Controller Is Nothing Then

            Try

                ' Platinum-family controllers expose their alarms through ActiveAlarms. Other
                ' controllers fill a cNetAlarm passed to ReadAlarmFromController and report
                ' success as a Boolean.
                If IsPLatinumFamily(Controller.ControlType) Then

                    m_structActiveAlarm = Controller.ActiveAlarms
                    If Not m_structActiveAlarm Is Nothing Then

                        m_enumSettingModeState = SettingModeState.READ_ALARM_OK
                    Else

                        m_enumSettingModeState = SettingModeState.IDLE
                    End If
                Else

                    ' The previous alarm object is disposed and replaced, so each read starts from
                    ' a fresh instance.
                    DisposeObject(m_structAlarm)
                    m_structAlarm = New SolnoLio.cNetAlarm
                    response = Controller.ReadAlarmFromController(m_structAlarm)

                    If response Then

                        m_enumSettingModeState = SettingModeState.READ_ALARM_OK
                    Else

                        m_enumSettingModeState = SettingModeState.IDLE
                    End If
                End If

            Catch ex As Exception
                m_enumSettingModeState = SettingModeState.IDLE
                WriteErrorToFile(NameOf(clsControllerManager), NameOf(ReadAlarms), 0, 0, ex.Message)
            End Try
        Else
            m_enumSettingModeState = SettingModeState.IDLE
            WriteErrorToFile(NameOf(clsControllerManager), NameOf(ReadAlarms), 0, 0, "Controller is NULL")
        End If
    End Sub
    ''' <summary>
    ''' Runs only after ReadAlarms found a controller and produced an alarm object. It uses the same
    ''' family test to pick which alarm field to pass. Non-Platinum controllers display Nothing
    ''' after the check, because their alarm lives in m_structAlarm and not in m_structActiveAlarm.
    ''' </summary>
    Private Sub CheckAlarm()

        m_enumSettingModeState = SettingModeState.IN_PROCESS

        If IsPLatinumFamily(Controller.ControlType) Then

            Controller.CheckActiveAlarm(m_structActiveAlarm)
            DisplayAlarm(m_structActiveAlarm)
        Else
            Controller.CheckAlarm(m_structAlarm)
            DisplayAlarm(Nothing)
        End If

        m_enumSettingModeState = SettingModeState.IDLE
    End Sub
#End Region
#Region "Read Fast Main Screen Function"
    ''' <summary>
    ''' Adds one to the enum value, so the state that follows is the member declared right after the
    ''' current one. After PREPARE_TO_READ_MAIN_SCREEN_TABLE this must be the member
    ''' MainScreenThread handles next, so the enum order must not change.
    ''' </summary>
    Private Sub GO_TO_NEXT_MAIN_SCREEN_STATE()

        m_enumMainScreenProcessState += 1
    End Sub

    ''' <summary>
    ''' Jumps straight to the done state. PrepareToReadMainScreen uses it on failure to skip the
    ''' controller read.
    ''' </summary>
    Private Sub DONE_MAIN_SCREEN_PROCESS()

        m_enumMainScreenProcessState = MainScreenTableReadProcessStates.READ_MAIN_SCREEN_TABLE_DONE
    End Sub

    Private Sub DONE_FAST_MAIN_SCREEN_PROCESS()

        m_enumFastMainScreenProcessState = FastMainScreenTableReadProcessStates.READ_FAST_MAIN_SCREEN_TABLE_DONE
    End Sub

    Private Sub SET_NEXT_CONTROLLER_STATE()

        m_enumMainScreenProcessState = MainScreenTableReadProcessStates.SET_NEXT_CONTROLLER

    End Sub

    '****************************************************************
    '	Fast Main Screen thread
    '
    '		Will wait for response from Fast Main Screen Request...
    '****************************************************************
    Friend Sub FastMainScreenThread(ByVal Request As clsRNBLEngine.RNBLRequest, Optional ByVal NotifyToGUI As Boolean = True)

        WriteLoggerFile(NameOf(clsControllerManager), NameOf(FastMainScreenThread), m_intControllerNumber, 0, "Start reading controller's Fast Main Screen...", 0, True, True, "", False, True, "", False)

        SyncLock m_objLockFastkMainScreen
            Do Until m_enumFastMainScreenProcessState = FastMainScreenTableReadProcessStates.IDLE
                Try

                    Select Case m_enumFastMainScreenProcessState

                        Case FastMainScreenTableReadProcessStates.PREPARE_TO_READ_FAST_MAIN_SCREEN_TABLE

                            ' The wait state is set before preparing so that a failed prepare can
                            ' overwrite it with the done state. The read is then skipped instead
                            ' of running against an uninitialized table.
                            m_enumFastMainScreenProcessState = FastMainScreenTableReadProcessStates.WAIT_FOR_FAST_MAIN_SCREEN_TABLE
                            PrepareToReadFastMainScreen(Request)

                        Case FastMainScreenTableReadProcessStates.WAIT_FOR_FAST_MAIN_SCREEN_TABLE

                            ' The controller reads the data, shows it through the object stored
                            ' under the request's token and current menu, and returns the next
                            ' state, for example READ_OK, READ_ERROR or RELOAD_CONTROLLER_DATA.
                            m_enumFastMainScreenProcessState = Controller.ReadAndDisplayFastMainScreenData(Me(Request.TokenID, m_intMenuInProcess, False), Request.ClientLanguage)

                        Case FastMainScreenTableReadProcessStates.READ_OK

                            WriteLoggerFile(NameOf(clsControllerManager), NameOf(FastMainScreenThread), m_intControllerNumber, 0, "Fast Main Screen READ_OK", 0, True, True, "", False, True, "", False)
                            FastMainScreenReadOK()

                        Case FastMainScreenTableReadProcessStates.RELOAD_CONTROLLER_DATA

                            ReloadControllerData(eReloadInitiator.FAST_MAIN_SCREEN)

                        Case FastMainScreenTableReadProcessStates.READ_SWITCH_CHANGE
                            'Read new switches status where NOT READ
                            ReadSwitchChange(False)
                            ' After the switch read, the loop goes to the done state, which runs
                            ' ReadMainScreenDone with this request.
                            DONE_FAST_MAIN_SCREEN_PROCESS()

                        Case FastMainScreenTableReadProcessStates.READ_ERROR
                            WriteErrorToFile(NameOf(clsControllerManager), NameOf(FastMainScreenThread), m_intControllerNumber, 0, "Fast Main Screen READ_ERROR")
                            ' Plain read errors pass False for GUI notification; only
                            ' READ_MAIN_SCREEN_TABLE_ERROR passes the caller's NotifyToGUI flag.
                            ErrorReadingFastMainScreen(Request, False)

                        Case FastMainScreenTableReadProcessStates.ERROR_DONE

                            m_enumFastMainScreenProcessState = FastMainScreenTableReadProcessStates.IDLE 'I wait for a response from GUI
                        Case FastMainScreenTableReadProcessStates.READ_MAIN_SCREEN_TABLE_ERROR

                            ErrorReadingFastMainScreen(Request, NotifyToGUI)
                        Case FastMainScreenTableReadProcessStates.READ_FAST_MAIN_SCREEN_TABLE_DONE

                            ReadMainScreenDone(Request)
                        Case FastMainScreenTableReadProcessStates.WAIT_FOR_SAVE_SETTING_TO_FINISH
                            FastMainScreenWaitForSaveLoadSettingToFinish()


                        ' These states have no handler in this loop and change nothing on the
                        ' pass.
                        Case FastMainScreenTableReadProcessStates.PREPARE_TO_READ_ALARM
                        Case FastMainScreenTableReadProcessStates.WAIT_FOR_ALARM
                        Case FastMainScreenTableReadProcessStates.READ_ALARM_OK
                        Case FastMainScreenTableReadProcessStates.ALARM_MESSAGE
                        Case FastMainScreenTableReadProcessStates.ACK_ALARM
                        Case FastMainScreenTableReadProcessStates.ALARM_SENT_TO_CONTROLLER
                        Case FastMainScreenTableReadProcessStates.READ_MAIN_SCREEN_TABLE_DONE
                    End Select

                Catch ex As Exception

                    WriteErrorToFile(NameOf(clsControllerManager), NameOf(FastMainScreenThread), m_intControllerNumber, 0, ex.ToString & vbCrLf & "[Fast Main Screen Thread State: " & m_enumFastMainScreenProcessState.ToString & "]")
                    ' Any exception ends the whole read instead of retrying, and the logged
                    ' message includes the state in which it failed.
                    m_enumFastMainScreenProcessState = FastMainScreenTableReadProcessStates.IDLE
                End Try
            Loop
        End SyncLock
    End Sub
#End Region
    '****************************************************************
    '	Main Screen thread
    '
    '		Will wait for response from Main Screen Request...
    '****************************************************************
    Friend Sub MainScreenThread(ByVal Request As clsRNBLEngine.RNBLRequest, Optional ByVal NotifyToGUI As Boolean = True)


        WriteLoggerFile(NameOf(clsControllerManager), NameOf(MainScreenThread), m_intControllerNumber, 0, "Start reading controller's Main Screen...", 0, True, True, "", False, True, "", False)

        If m_enumInterfaceConfiguration = eInterfaceConfiguration.ROM_BASED_PROTOCOL Then
            RestartMainScreenWatchDogTimer()
        End If

        SyncLock m_objMainScreenLock
            Do Until m_enumMainScreenProcessState = MainScreenTableReadProcessStates.IDLE

                Try
                    WriteLoggerFile(NameOf(clsControllerManager), NameOf(MainScreenThread), m_intControllerNumber, 0, String.Format("Main Screen Process State: {0}", m_enumMainScreenProcessState), 0, config_set.DebugSet.LogMainScreenThread, False, "", False, False, "", config_set.DebugSet.LogMainScreenThread)

                    Select Case m_enumMainScreenProcessState

                        Case MainScreenTableReadProcessStates.PREPARE_TO_READ_MAIN_SCREEN_TABLE

                            PrepareToReadMainScreen(Request)

                            ' The interval counter alternates between two roles. On a pass where
                            ' it is 0, the current time is stored and the counter is set to 1 as a
                            ' marker. On the next pass the elapsed whole seconds are logged and
                            ' the counter goes back to 0. For example, reads at t and t+5s log 5,
                            ' and the read after that starts a new measurement.
                            If m_intIntervalsInSeconds = 0 Then
                                m_objIntervals = Now
                                m_intIntervalsInSeconds = 1
                            Else
                                m_intIntervalsInSeconds = DateDiff(DateInterval.Second, m_objIntervals, Now)
                                WriteLoggerFile(NameOf(clsControllerManager), NameOf(MainScreenThread), m_intControllerNumber, 0, String.Format("Main Screen Intervals (in seconds):{0}", m_intIntervalsInSeconds), 0, True, True, "", False, True, "", False)
                                m_intIntervalsInSeconds = 0
                            End If


                        Case MainScreenTableReadProcessStates.WAIT_FOR_MAIN_SCREEN_TABLE
                            ' The controller returns the next state. A TRY_AGAIN result only
                            ' re-enters the wait state on the next pass, which repeats this read.
                            m_enumMainScreenProcessState = Controller.ReadAndDisplayMainScreenData(Me(Request.TokenID, m_intMenuInProcess, False), Request.ClientLanguage)

                        Case MainScreenTableReadProcessStates.WAIT_FOR_MAIN_SCREEN_TABLE_TRY_AGAIN

                            m_enumMainScreenProcessState = MainScreenTableReadProcessStates.WAIT_FOR_MAIN_SCREEN_TABLE

                        Case MainScreenTableReadProcessStates.READ_OK
                            WriteLoggerFile(NameOf(clsControllerManager), NameOf(MainScreenThread), m_intControllerNumber, 0, "Main Screen READ_OK")
                            MainScreenReadOK()

                        Case MainScreenTableReadProcessStates.RELOAD_CONTROLLER_DATA

                            ReloadControllerData(eReloadInitiator.MAIN_SCREEN)

                        Case MainScreenTableReadProcessStates.READ_ERROR_TIME_OUT
                            WriteErrorToFile(NameOf(clsControllerManager), NameOf(MainScreenThread), m_intControllerNumber, 0, "Main Screen READ_ERROR_TIME_OUT")
                            ' A timeout first checks whether the house is disconnected, then stops
                            ' the loop. Unlike READ_ERROR, it leaves m_boolIsCurrentlyDisconnected
                            ' as set elsewhere.
                            CheckIfHouseIsDisconnect()
                            m_enumMainScreenProcessState = MainScreenTableReadProcessStates.IDLE 'I wait for a response from GUI

                        Case MainScreenTableReadProcessStates.READ_ERROR
                            WriteErrorToFile(NameOf(clsControllerManager), NameOf(MainScreenThread), m_intControllerNumber, 0, "Main Screen READ_ERROR")

                            m_boolIsCurrentlyDisconnected = False
                            m_enumMainScreenProcessState = MainScreenTableReadProcessStates.IDLE 'I wait for a response from GUI

                        Case MainScreenTableReadProcessStates.READ_ERROR_HOUSE_IS_NOT_ACTIVE

                            m_enumMainScreenProcessState = MainScreenTableReadProcessStates.IDLE 'I wait for a response from GUI

                        Case MainScreenTableReadProcessStates.READ_MAIN_SCREEN_TABLE_DONE
                            ' Unlike the fast loop, this loop sets IDLE itself after
                            ' ReadMainScreenDone, so the read ends here.
                            ReadMainScreenDone(Request)
                            m_enumMainScreenProcessState = MainScreenTableReadProcessStates.IDLE
                        Case MainScreenTableReadProcessStates.READ_MAIN_SCREEN_TABLE_ERROR
                        Case MainScreenTableReadProcessStates.PREPARE_TO_READ_ALARM
                        Case MainScreenTableReadProcessStates.WAIT_FOR_ALARM
                        Case MainScreenTableReadProcessStates.ALARM_MESSAGE
                        Case MainScreenTableReadProcessStates.ACK_ALARM

                    End Select

                Catch ex As Exception
                    WriteErrorToFile(NameOf(clsControllerManager), NameOf(MainScreenThread), m_intControllerNumber, 0, ex.ToString & vbCrLf & "[Main Screen Thread State: " & m_enumMainScreenProcessState.ToString & "]")
                    m_enumMainScreenProcessState = MainScreenTableReadProcessStates.IDLE
                End Try
            Loop
        End SyncLock
    End Sub


    ''' <summary>
    ''' If a cold start is flagged, the timer is stopped first. Then, if this object is not disposed
    ''' and the timer still exists, it is stopped and started so that its countdown begins again.
    ''' After RaiseColdStartEventDueNoMainScreenRequests has set the timer to Nothing, the restart
    ''' step does nothing.
    ''' </summary>
    Private Sub RestartMainScreenWatchDogTimer()

        If IsColdStart Then
            StopMainScreenWatchDog()
        End If


        If Not m_disposed AndAlso
            Not m_objMainScreenWatchDogTimer Is Nothing Then
            SyncLock m_objMainScreenWatchDogTimerLock
                m_objMainScreenWatchDogTimer?.Stop()
                m_objMainScreenWatchDogTimer?.Start()

                WriteLoggerFile(NameOf(clsControllerManager), NameOf(RestartMainScreenWatchDogTimer), 0, 0, String.Format("WatchDogTimer in clsControllerManager was reset. Thread id: {0}.", Thread.CurrentThread.ManagedThreadId), 0, config_set.DebugSet.LogRequestsHandling)
            End SyncLock
        End If
    End Sub

    ''' <summary>
    ''' Acts only under the ROM-based protocol. While a switch relay is active, as set by
    ''' ReadSwitchChange, it just restarts the watchdog. Otherwise it stops and disposes the timer
    ''' under its lock, flags the cold start, and raises ReloadController_Event with this
    ''' controller's number and -1.
    ''' </summary>
    Private Sub RaiseColdStartEventDueNoMainScreenRequests()

        If m_enumInterfaceConfiguration = eInterfaceConfiguration.ROM_BASED_PROTOCOL Then
            If _IsSwitchRelay Then
                'Do Nothing in case of Switch can change event
                RestartMainScreenWatchDogTimer()
            Else

                SyncLock m_objMainScreenWatchDogTimerLock

                    m_objMainScreenWatchDogTimer?.Stop()
                    m_objMainScreenWatchDogTimer?.Dispose()
                    ' Clearing the field makes later restarts skip the disposed timer through
                    ' their Nothing check.
                    m_objMainScreenWatchDogTimer = Nothing

                End SyncLock
                IsColdStart = True
                WriteLoggerFile("ControlerManager", NameOf(RaiseColdStartEventDueNoMainScreenRequests), m_intControllerNumber, 0, "IsColdStart = True")

                EventManagerObj.Raise_Event(Events.ReloadController_Event, New List(Of Object)({m_intControllerNumber, -1}),,, , NameOf(RaiseColdStartEventDueNoMainScreenRequests))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Shares the timer lock with the restart and dispose paths, so a stop cannot interleave with
    ''' them.
    ''' </summary>
    Private Sub StopMainScreenWatchDog()
        If m_enumInterfaceConfiguration = eInterfaceConfiguration.ROM_BASED_PROTOCOL Then
            SyncLock m_objMainScreenWatchDogTimerLock

                m_objMainScreenWatchDogTimer?.Stop()

            End SyncLock
        End If
    End Sub

    ''' <summary>
    ''' On success it stores the controller's main screen object under the request's token,
    ''' initializes the data table, and advances to the next state. On failure it jumps to the done
    ''' state.
    ''' </summary>
    Private Sub PrepareToReadMainScreen(ByVal Request As clsRNBLEngine.RNBLRequest)

        Try

            ' try to find bug in ROT 7.3 that read in all requests from HAT 2 --> NEED FOR TESTING ONLY!!!!!!
            ' it seems that instead of making the request, it uses the same request")
            If Controller.ControlType = ControllerType.ROT_7 And Controller.CtrlVerMajor >= 7 And Controller.CtrlVerMinor < 3 Then

                DisposeObject(m_dtMainScreenDataForGUI)
                m_dtMainScreenDataForGUI = New DataTable("Main Screen")

            End If

            Me(Request.TokenID, 0, False) = Controller.MainScreen
            Controller.InitDataMainScreenHolderObject(m_dtMainScreenDataForGUI)

            GO_TO_NEXT_MAIN_SCREEN_STATE()

        Catch ex As Exception
            WriteErrorToFile(NameOf(clsControllerManager), NameOf(PrepareToReadMainScreen), m_intControllerNumber, 0, "Failed preparing controller's main screen to read: " & ex.ToString)
            DONE_MAIN_SCREEN_PROCESS()

        End Try
    End Sub
    ''' <summary>
    ''' Unlike the full main screen, the fast table is always disposed and recreated. The duration
    ''' is logged even when preparing fails, because the timing lines sit outside the Try.
    ''' </summary>
    Private Sub PrepareToReadFastMainScreen(ByVal Request As clsRNBLEngine.RNBLRequest)
        Dim BEG As Date
        Dim FIN As Date
        BEG = Date.Now

        Try
            Me(Request.TokenID, 0, False) = Controller.FastMainScreen
            DisposeObject(m_dtFastMainScreenDataForGUI)
            m_dtFastMainScreenDataForGUI = New DataTable("Fast Main Screen")
            Controller.InitDataFastMainScreenHolderObject(m_dtFastMainScreenDataForGUI)

        Catch ex As Exception
            WriteErrorToFile(NameOf(clsControllerManager), NameOf(PrepareToReadFastMainScreen), m_intControllerNumber, 0, "Failed preparing controller's fast main screen to read: " & ex.ToString)
            ' A failed prepare jumps to the done state, skipping the controller read. The caller
            ' sets the wait state before calling, so this state is kept.
            DONE_FAST_MAIN_SCREEN_PROCESS()

        End Try
        FIN = Date.Now
        WriteSystemLoadingActionToPerformanceLog(NameOf(PrepareToReadFastMainScreen), BEG, FIN)
    End Sub

    ''' <summary>
    ''' Resets the controller's failure counter, which FastMainScreenReadOK also resets. It then
    ''' moves to the done state and marks the controller connected.
    ''' </summary>
    Private Sub MainScreenReadOK()
        Dim BEG As Date
        Dim FIN As Date
        BEG = Date.Now

        Controller.MainScreenFailedNum = 0

        m_enumMainScreenProcessState = MainScreenTableReadProcessStates.READ_MAIN_SCREEN_TABLE_DONE

        Status.ConnectionStatus = eConnectionStatus.Connected

        m_boolIsCurrentlyDisconnected = False

        FIN = Date.Now
        WriteSystemLoadingActionToPerformanceLog(NameOf(MainScreenReadOK), BEG, FIN)
    End Sub

    ''' <summary>
    ''' Same as MainScreenReadOK, but it moves the fast loop's state field instead of the full main
    ''' screen's.
    ''' </summary>
    Private Sub FastMainScreenReadOK()
        Dim BEG As Date
        Dim FIN As Date
        BEG = Date.Now

        Controller.MainScreenFailedNum = 0

        m_enumFastMainScreenProcessState = FastMainScreenTableReadProcessStates.READ_FAST_MAIN_SCREEN_TABLE_DONE

        Status.ConnectionStatus = eConnectionStatus.Connected

        m_boolIsCurrentlyDisconnected = False

        FIN = Date.Now
        WriteSystemLoadingActionToPerformanceLog(NameOf(FastMainScreenReadOK), BEG, FIN)
    End Sub


    '**********************
    '	ReloadControllerData
    '	
    '   This function is used when Controller date changed or 
    '   Mix of new configuration
    '**********************
    Private Sub ReloadControllerData(ReloadInitiator As eReloadInitiator)
        ' m_boolReloadConfig stays True for the whole reload. The signature is read first, then
        ' the configuration, extra data, table preferences and main screen table are loaded in
        ' that order, before the focused menu is reloaded and the cache is reactivated. The
        ' controller is marked connected at the end.
        Dim BEG As Date
        Dim FIN As Date

        WriteLoggerFile(NameOf(clsControllerManager), NameOf(ReloadControllerData), m_intControllerNumber, 0, "Reload Controller Data Due To New Signature Read In Main Screen", 0, True, False, "", False, True, "", False)

        BEG = Date.Now

        m_boolReloadConfig = True

        'reload signature for first              
        Controller.GetControllerSignature(True)

        WriteLoggerFile(NameOf(clsControllerManager), NameOf(ReloadControllerData), m_intControllerNumber, 0, "Start LoadControllerConfigurationProcess...", 0, True, True, "", False, True, "", False)
        LoadControllerConfigurationProcess(False, ReloadInitiator)
        Controller.ReadControllerExtraConfigurationData()
        Controller.InitiateTablePreferences()
        Controller.InitMainScreenTableData()

        ' Default units are set only for the VELVONO_NET interface.
        If m_enumInterfaceConfiguration = eInterfaceConfiguration.VELVONO_NET Then

            Controller.SetDefaultUnits()
        End If

        ReloadFocusedControllerMenu()

        ActivateCache(False, Nothing)

        m_boolReloadConfig = False

        Status.ConnectionStatus = eConnectionStatus.Connected

        m_boolIsCurrentlyDisconnected = False

        FIN = Date.Now
        WriteSystemLoadingActionToPerformanceLog(NameOf(ReloadControllerData), BEG, FIN)

    End Sub
    ''' <summary>
    ''' A shorter reload that runs only the configuration load, table preferences and, for
    ''' VELVONO_NET, default units. It passes the OTHER initiator and does not re-read the
    ''' signature.
    ''' </summary>
    Private Sub ReloadControllerDataAfterTransmitTable()

        m_boolReloadConfig = True

        WriteLoggerFile(NameOf(clsControllerManager), NameOf(ReloadControllerDataAfterTransmitTable), m_intControllerNumber, 0, "Start LoadControllerConfigurationProcess...", 0, True, True, "", False, True, "", False)
        LoadControllerConfigurationProcess(False, eReloadInitiator.OTHER)
        Controller.InitiateTablePreferences()

        If m_enumInterfaceConfiguration = eInterfaceConfiguration.VELVONO_NET Then

            Controller.SetDefaultUnits()
        End If

        m_boolReloadConfig = False

    End Sub
    ''' <summary>
    ''' Works only when switch change events are allowed and the protocol is ROM-based. Passing
    ''' isConfirm as True clears boolCommit before the loop, so no read happens.
    ''' </summary>
    Private Sub ReadSwitchChange(Optional isConfirm As Boolean = False)
        WriteLoggerFile(NameOf(clsControllerManager), NameOf(ReadSwitchChange), m_intControllerNumber, 0, "Start ReadSwitchChange...", 0, True, True, "", False, True, "", False)
        If m_boolIsSwitchesChangeEventCanBeRaised AndAlso
            m_enumInterfaceConfiguration = eInterfaceConfiguration.ROM_BASED_PROTOCOL Then
            Dim BEG As Date
            Dim FIN As Date
            Dim boolCommit As Boolean
            boolCommit = True
            BEG = Date.Now


            If isConfirm Then
                boolCommit = False
            End If

            ' The Else branch below is reached only if the read clears boolCommit. A Nothing
            ' result returns at once, leaving the lock and skipping the performance log.
            Do While boolCommit
                SyncLock SwitchLock
                    Dim switchChange As SolnoLio.cSwitchesStatus
                    switchChange = Controller.ReadControllerSwitchChange(boolCommit)
                    If switchChange Is Nothing Then Return
                    If boolCommit Then
                        SwitchChangeEvent(switchChange)
                        ' The relay flag makes RaiseColdStartEventDueNoMainScreenRequests restart
                        ' the watchdog instead of forcing a cold start.
                        _IsSwitchRelay = True
                    Else
                        SwitchChangeCanceled()
                        _IsSwitchRelay = False
                    End If
                End SyncLock
            Loop

            FIN = Date.Now
            WriteSystemLoadingActionToPerformanceLog(NameOf(ReadSwitchChange), BEG, FIN)
        End If
    End Sub

    ''' <summary>
    ''' Drops the cached switch list, so the next SwitchChangeEvent is treated as the first one. It
    ''' then notifies listeners with an empty list.
    ''' </summary>
    Private Sub SwitchChangeCanceled()

        Dim listSwitches As New List(Of clsSwitchInfo)
        If (m_listSwitchesTemp IsNot Nothing) Then
            m_listSwitchesTemp.Clear()
            m_listSwitchesTemp = Nothing
        End If

        OnSwitchesChanged(ControllerNumber, RoomNumber, listSwitches)
    End Sub

    ''' <summary>
    ''' Copies the controller's switch entries into clsSwitchInfo objects. The first list is always
    ''' sent. Later lists are sent, and replace the cache, only when CompareSwitchesList finds a
    ''' difference, so repeated identical reads raise no event.
    ''' </summary>
    Private Sub SwitchChangeEvent(ByVal switchChange As SolnoLio.cSwitchesStatus)

        Dim listSwitches As New List(Of clsSwitchInfo)

        For intindx As Integer = 0 To switchChange.SwitchesList.Count - 1

            listSwitches.Add(New clsSwitchInfo With {.SwitchNumber = switchChange.SwitchesList(intindx).SwitchNumber, .IsSwitchChange = switchChange.SwitchesList(intindx).IsSwitchChange, .SwitchStatus = switchChange.SwitchesList(intindx).SwitchStatus})
        Next

        If m_listSwitchesTemp Is Nothing Then 'First time
            m_listSwitchesTemp = New List(Of clsSwitchInfo)
            m_listSwitchesTemp.AddRange(listSwitches)
            OnSwitchesChanged(ControllerNumber, RoomNumber, listSwitches)
        Else  'Check if somthing new in the open switches list except the switch time
            If Not CompareSwitchesList(listSwitches, m_listSwitchesTemp) Then
                m_listSwitchesTemp.Clear()
                m_listSwitchesTemp.AddRange(listSwitches)
                OnSwitchesChanged(ControllerNumber, RoomNumber, listSwitches)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Both lists Nothing counts as equal, and exactly one Nothing as different. Otherwise the
    ''' lists must have the same count and, position by position, the same change flag, number and
    ''' status. The comparison depends on order: [switch 1 on, switch 2 off] against [switch 2 off,
    ''' switch 1 on] returns False.
    ''' </summary>
    Public Function CompareSwitchesList(ByVal swList As List(Of clsSwitchInfo), ByVal swtempList As List(Of clsSwitchInfo))
        If swList Is Nothing AndAlso swtempList Is Nothing Then
            Return True
        End If
        If swList Is Nothing Or swtempList Is Nothing Then
            Return False
        End If

        If swList.Count <> swtempList.Count Then
            Return False
        End If

        For intIndex As Integer = 0 To swList.Count - 1
            If (swList(intIndex).IsSwitchChange <> swtempList(intIndex).IsSwitchChange) Or
                (swList(intIndex).SwitchNumber <> swtempList(intIndex).SwitchNumber) Or
                (swList(intIndex).SwitchStatus <> swtempList(intIndex).SwitchStatus) Then
                Return False
            End If

        Next

        Return True
    End Function
End Class
