' Handles one controller's status display: it finishes the fast main screen read, builds alarm
' lists, reminders and warnings, publishes overview status, loads main screen parameters and
' starts cache loading. ReadMainScreenDone calls UpdateFocusedControllerOverviewStatus, which
' reads status under m_objSyncLockObject and raises OverviewStatusUpdated after the lock is
' released. For Platinum controllers on the main screen it then runs CheckReminder and
' CheckWarning, and each of these raises its own event. Both fast main screen end paths set
' m_enumFastMainScreenProcessState back to 0. The wait step moves that state forward only when no
' save or load of settings is running.
Imports DalnoMex
Imports SolnoLio
Imports Smart_Tables
Imports DevicesGroupsManager
Imports ControllerConfiguration
Imports System.Threading
Imports RSW2_Tables
Imports Communication
Imports Newtonsoft.Json
Imports AC2000_Broiler
Imports GatewayCommObjects
Imports PlatinumPro

Partial Public Class clsControllerManager
    Implements IDisposable

    Public Event AlarmsChanged As AlarmsChangedEventHandler
    Public Event OverviewStatusUpdated As OverviewStatusUpdatedEventHandler
    Public Event TempReminderMessage As TempReminderMessageEventHandler
    Public Event WarningMessage As WarningMessageEventHandler

#Region "Fast Main Screen"
    ''' <summary>
    ''' Runs when a fast main screen request completes. Passing Nothing for the CancellationToken
    ''' structure gives the default token, which is never cancelled, so the overview update in this
    ''' call cannot throw OperationCanceledException.
    ''' </summary>
    Private Sub ReadMainScreenDone(ByVal Request As clsRNBLEngine.RNBLRequest)

        Dim dtStart As DateTime = DateTime.Now
        Dim dtEnd As DateTime

        Try

            Utilities.WriteLoggerFile("clsControllerManager", "ReadMainScreenDone", m_intControllerNumber, 0,
                                      "Start reading controller's main screen successfully!", 0, config_set.DebugSet.LogMainScreenThread, , , , , , config_set.DebugSet.LogMainScreenThread)
            UpdateFocusedControllerOverviewStatus(cancellationToken:=Nothing, SelectedLanguage:=Request.ClientLanguage)
            Utilities.WriteLoggerFile("clsControllerManager", "ReadMainScreenDone", m_intControllerNumber, 0,
                                      "Done reading controller's main screen successfully!", 0, config_set.DebugSet.LogMainScreenThread, , , , , , config_set.DebugSet.LogMainScreenThread)

            ' Temperature reminders and warnings are checked only for the Platinum family, and
            ' only while the controller reports that it is on its main screen.
            If Utilities.IsPLatinumFamily(Controller.ControlType) AndAlso Controller.IsOnMainScreen Then
                Utilities.WriteLoggerFile("clsControllerManager", "ReadMainScreenDone", m_intControllerNumber, 0, "Check Reminder", 0, config_set.DebugSet.LogMainScreenThread, , , , , , config_set.DebugSet.LogMainScreenThread)
                CheckReminder()
                Utilities.WriteLoggerFile("clsControllerManager", "ReadMainScreenDone", m_intControllerNumber, 0, "Check Warning", 0, config_set.DebugSet.LogMainScreenThread, , , , , , config_set.DebugSet.LogMainScreenThread)
                CheckWarning()
            End If

        Catch ex As Exception
            Utilities.WriteErrorToFile("clsControllerManager", "ReadMainScreenDone", m_intControllerNumber, 0, ex.ToString, 0, True)
        End Try

        ' This sits outside the Try block, so the state machine goes back to 0 whether or not the
        ' overview update or the reminder checks threw.
        m_enumFastMainScreenProcessState = 0

        dtEnd = DateTime.Now
        Utilities.WriteSystemLoadingActionToPerformanceLog("ReadMainScreenDone", dtStart, dtEnd)

    End Sub

    ''' <summary>
    ''' The error is written with code UpdateFastMainScreen into m_dtErrorsForGUI. When NotifyToGUI
    ''' is True, the requester also gets an UpdateMainScreen result with an empty payload. The state
    ''' is reset to 0 in both cases.
    ''' </summary>
    Private Sub ErrorReadingFastMainScreen(ByVal Request As clsRNBLEngine.RNBLRequest, ByVal NotifyToGUI As Boolean)

        Utilities.WriteErrorToFile("clsControllerManager", "ErrorReadingFastMainScreen", m_intControllerNumber, 0,
                                   "Error reading Fast Main Screen", 0, , , m_dtErrorsForGUI, RNBL_ERRORS_CODES.UpdateFastMainScreen)
        If NotifyToGUI Then
            NotifyRequestApplicant(Request, eRNBLResult.UpdateMainScreen, Nothing, Nothing, 0, Nothing, Nothing, 0)
        End If

        m_enumFastMainScreenProcessState = 0

    End Sub

    ''' <summary>
    ''' One polling step of the fast main screen process. While a save or load of settings is
    ''' running, it sleeps 1 s and leaves the state as it is, so the same step runs again. Otherwise
    ''' it moves the state to ActiveAlarmsTable_Start. The logged time includes the sleep.
    ''' </summary>
    Private Sub FastMainScreenWaitForSaveLoadSettingToFinish()

        Dim dtStart As DateTime = DateTime.Now
        Dim dtEnd As DateTime

        If SaveLoadSettingInProcess Then
            Thread.Sleep(1000)
        Else
            m_enumFastMainScreenProcessState = FastMainScreenTableReadProcessStates.ActiveAlarmsTable_Start
        End If

        dtEnd = DateTime.Now
        Utilities.WriteSystemLoadingActionToPerformanceLog("WaitForSaveLoadSettingToFinish", dtStart, dtEnd)

    End Sub

#End Region

#Region "Display Alarm"

    ''' <summary>
    ''' activeAlarm is typed as Object, so members such as MaxActiveAlarms, Alarm and growthDay are
    ''' resolved by late binding at run time. The AlarmsChanged event and the whole method only do
    ''' work when m_boolShowAlarm is True.
    ''' </summary>
    Private Sub DisplayAlarm(Optional ByVal activeAlarm As Object = Nothing)
        Dim Alarms As New List(Of AlarmData)
        Dim objTime_DT As structDT
        Dim iGrowthDay As Short
        Dim iDay, iMonth As Integer
        Dim dtTemp As DateTime

        If m_boolShowAlarm Then
            ' This path reads the active alarm table and is taken when one is passed with
            ' MaxActiveAlarms above 0. A table with MaxActiveAlarms 0 falls through to the
            ' ControllerAlarms path, and its growthDay is still used there.
            If CBool(activeAlarm IsNot Nothing) AndAlso (activeAlarm.MaxActiveAlarms > 0) Then

                objTime_DT = New structDT
                dtTemp = Controller.ControllerTime
                iGrowthDay = Controller.GrowthDay
                ' The growth day is split into 30-day months. For growth day 45: day 15, month 1,
                ' so Month becomes 2 + 1 = 3. Growth day 30 gives day 0 and Month 3.
                iDay = ExtractSingleMonthDays(iGrowthDay)
                iMonth = ExtractMonthesFromDays(iGrowthDay)

                objTime_DT.Year = DateTime.Now.Year
                objTime_DT.Month = 2 + iMonth
                objTime_DT.Day = iDay
                objTime_DT.Hour = dtTemp.Hour
                objTime_DT.Minute = dtTemp.Minute

                ' The loop runs to ListStructActiveAlarm.Count but reads each entry through
                ' Alarm(i), so both must cover the same indexes.
                For i = 0 To activeAlarm.ListStructActiveAlarm.Count - 1
                    Dim objAlarm As New AlarmData
                    Dim strTimeTemp As Object
                    Dim iDayTemp As Object
                    Dim iSingleDayTemp, iMonthTemp As Integer

                    ' The DOS time is turned into an "h:m:s" string and split on ':'. Three parts
                    ' are needed. An empty result leaves hour, minute and seconds at their default
                    ' values.
                    strTimeTemp = Utilities.FromDosTimeFormatToTime(activeAlarm.Alarm(i).Time, Date_Part.VBHour)
                    iDayTemp = activeAlarm.Alarm(i).Day
                    Dim strStart As String()
                    iSingleDayTemp = ExtractSingleMonthDays(iDayTemp)
                    iMonthTemp = ExtractMonthesFromDays(iDayTemp)

                    Dim objTimeTemp_DT As New structDT
                    If Not String.IsNullOrEmpty(strTimeTemp) Then
                        strStart = strTimeTemp.Split(New Char() {":"c})
                        objTimeTemp_DT.Hour = strStart(0)
                        objTimeTemp_DT.Minute = strStart(1)
                        objTimeTemp_DT.Seconds = strStart(2)
                    End If

                    ' strTimeTemp now holds DateTime.Now through late binding, and only its Year
                    ' is used. Month and day come from the alarm's own day count, using the same
                    ' 30-day split as above.
                    strTimeTemp = DateTime.Now
                    objTimeTemp_DT.Year = strTimeTemp.Year
                    objTimeTemp_DT.Month = 2 + iMonthTemp
                    objTimeTemp_DT.Day = iSingleDayTemp

                    objAlarm.m_objAlarmDT = objTimeTemp_DT
                    ' The message lookup passes True only for major versions 5, 6 or 7 with minor
                    ' 20 or higher. For example, 6.20 gives True, 6.19 gives False and 8.30 gives
                    ' False.
                    Select Case Controller.CtrlVerMajor
                        Case 5, 6, 7
                            If Controller.CtrlVerMinor >= 20 Then
                                objAlarm.m_strAlarmMsg = Utilities.GetAlarmMessage(activeAlarm.Alarm(i).Code, True)
                            Else
                                objAlarm.m_strAlarmMsg = Utilities.GetAlarmMessage(activeAlarm.Alarm(i).Code, False)
                            End If
                        Case Else
                            objAlarm.m_strAlarmMsg = Utilities.GetAlarmMessage(activeAlarm.Alarm(i).Code, False)
                    End Select
                    ' Every alarm in the list shares the single controller timestamp built before
                    ' the loop.
                    objAlarm.m_objControllerDT = objTime_DT
                    objAlarm.IsActive = activeAlarm.Alarm(i).IsAlarmActive
                    Alarms.Add(objAlarm)
                Next
            Else 'Else for Platinum - For the pages that don't have Active Alarm Table.

                ' Fallback that builds the list from Controller.ControllerAlarms. It is used for
                ' pages without an active alarm table, or when the table is empty.
                Dim oNetAlarm As cNetAlarm
                oNetAlarm = Controller.ControllerAlarms

                If oNetAlarm IsNot Nothing AndAlso oNetAlarm.AlarmsIDs.Count > 0 Then
                    Dim dtTime As DateTime = DateTime.Now
                    Dim Dt As New structDT

                    ' The date parts come from the PC clock, and hour and minute come from the
                    ' controller's time.
                    dtTime = Controller.ControllerTime
                    Dt.Year = DateTime.Now.Year
                    Dt.Month = DateTime.Now.Month
                    Dt.Day = DateTime.Now.Day
                    Dt.Hour = dtTime.Hour
                    Dt.Minute = dtTime.Minute

                    ' Prestige controllers loop over oNetAlarm.Alarm.Count, and other types loop
                    ' over AlarmsIDs.Count. The outer check on AlarmsIDs.Count > 0 applies to
                    ' Prestige as well.
                    For i = 0 To IIf(Controller.ControlType = ControllerType.Prestige, oNetAlarm.Alarm.Count, oNetAlarm.AlarmsIDs.Count) - 1
                        Dim GUIAlarm As New AlarmData

                        dtTemp = DateTime.Now

                        Dim dtTime_none As New structDT
                        ' For Prestige, the alarm time is all zeros. The message is looked up with
                        ' a 0-based index plus that entry's ActiveAlarmNumbers value, which is
                        ' read through a cast to cControl_Element.
                        If Controller.ControlType = ControllerType.Prestige Then
                            dtTime_none.Year = 0
                            dtTime_none.Month = 0
                            dtTime_none.Day = 0
                            dtTime_none.Hour = 0
                            dtTime_none.Minute = 0
                            dtTime_none.Seconds = 0

                            Dim iController As cControl_Element = CType(Controller, cControl_Element)

                            GUIAlarm.m_strAlarmMsg = oNetAlarm.AlarmString(i, iController.ActiveAlarmNumbers(i))
                        Else
                            ' For other types, the year is 0 and the month and time come from the
                            ' PC clock. The day comes from activeAlarm.growthDay when an object
                            ' was passed. The message index is 1-based, so i = 0 reads alarm 1.
                            dtTime_none.Year = 0
                            dtTime_none.Month = dtTemp.Month
                            If activeAlarm Is Nothing Then
                                dtTime_none.Day = dtTemp.Day
                            Else
                                dtTime_none.Day = activeAlarm.growthDay
                            End If
                            dtTime_none.Hour = dtTemp.Hour
                            dtTime_none.Minute = dtTemp.Minute
                            dtTime_none.Seconds = dtTemp.Second

                            If Utilities.IsACFamily(Controller.ControlType) Then
                                GUIAlarm.m_strAlarmMsg = oNetAlarm.AlarmStringACFamily(i + 1)
                            Else
                                GUIAlarm.m_strAlarmMsg = oNetAlarm.AlarmString(i + 1)
                            End If
                        End If

                        GUIAlarm.m_objAlarmDT = dtTime_none

                        GUIAlarm.m_objControllerDT = Dt

                        ' Alarms whose message comes back empty are dropped, so the list can hold
                        ' fewer entries than the loop count.
                        If GUIAlarm.m_strAlarmMsg = String.Empty Then
                            Continue For
                        End If

                        Alarms.Add(GUIAlarm)
                    Next
                End If
            End If
            ' The event is raised even when the list is empty, so an empty alarm set is published
            ' as well.
            RaiseEvent AlarmsChanged(m_intControllerNumber, RoomNumber, Alarms)
            Utilities.WriteLoggerFile("clsControllerManager", "DisplayAlarm", 0, 0, String.Format("AlarmsChanged was raised. Alarms count is {0}.", Alarms.Count), 0, config_set.DebugSet.LogRequestsHandling)
        End If

    End Sub

    ''' <summary>
    ''' Day within a 30-day month: 65 gives 5, and 30 gives 0. The ByRef argument is not changed.
    ''' </summary>
    Private Function ExtractSingleMonthDays(ByRef Days As Integer) As Integer
        Return Days Mod 30
    End Function

    Private Function ExtractMonthesFromDays(ByRef Days As Integer) As Integer
        ' Whole 30-day months: 65 / 30 = 2.17, which floors to 2. The Double from Math.Floor is
        ' converted to Integer on return.
        Return Math.Floor(Days / 30)
    End Function

#End Region

#Region "Temp Reminder"

    ''' <summary>
    ''' The controller returns Nothing when no reminder is pending. Otherwise it fills a new
    ''' clsTempReminderStatus, which is published through TempReminderMessage.
    ''' </summary>
    Private Sub CheckReminder()
        Dim argTempReminder As TempReminder
        Dim controllerTempReminder As clsTempReminderStatus

        argTempReminder = Controller.CheckReminder
        If argTempReminder Is Nothing Then Return

        controllerTempReminder = New clsTempReminderStatus
        Controller.ShowReminder(argTempReminder, controllerTempReminder)

        RaiseEvent TempReminderMessage(m_intControllerNumber, RoomNumber, controllerTempReminder)

    End Sub

#End Region

#Region "Warning Message"

    ''' <summary>
    ''' Same pattern as CheckReminder. A Nothing result means no warning. Otherwise the controller
    ''' fills a new clsWarningStatus, which goes out through WarningMessage.
    ''' </summary>
    Private Sub CheckWarning()
        Dim argWarningReminder As WarningReminder
        Dim controllerWarningReminder As clsWarningStatus

        argWarningReminder = Controller.CheckWarning
        If argWarningReminder Is Nothing Then Return

        controllerWarningReminder = New clsWarningStatus
        Controller.ShowWarning(argWarningReminder, controllerWarningReminder)

        RaiseEvent WarningMessage(m_intControllerNumber, RoomNumber, controllerWarningReminder)

    End Sub

#End Region

#Region "Main Screen"
    ''' <summary>
    ''' Loads the main screen parameters lazily, only while the manager is Nothing. The manager is
    ''' assigned before the controller info and defaults are loaded, so if one of those later steps
    ''' throws, the error is logged and the next call does not try again.
    ''' </summary>
    Friend Sub LoadMainScreenData()

        Try
            If m_objMainScreenParametersManager Is Nothing Then
                ' The manager reads LanguageMainScreen.CSV from the language folder, together with
                ' the configured language index.
                m_objMainScreenParametersManager = New clsMainScreenParametersManager(DalnoMex.modConsts.LanguageFolder & "LanguageMainScreen.CSV", config_set.global_set.languageIndex)

                SetConrollerInfo()
                m_objMainScreenParametersManager.LoadControllerType(m_objControllerInfo)

                UpdateControllerMainScreenData()
            End If

        Catch ex As Exception
            Utilities.WriteErrorToFile("clsControllerManager", "LoadMainScreenData", m_intControllerNumber, 0, ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' These checks are independent Ifs, so a later match overwrites an earlier one. Platinum wraps
    ''' the controller's own info, while the other listed types are built from type and version
    ''' numbers. If nothing matched and no info exists yet, Controller.ControllerInfo is used as it
    ''' is.
    ''' </summary>
    Private Sub SetConrollerInfo()

        If Utilities.IsPLatinumFamily(Controller.ControlType) Then
            m_objControllerInfo = New ControllerInfo(Controller.ControllerInfo)
        End If
        If Utilities.IsACFamily(Controller.ControlType) Then
            m_objControllerInfo = New ControllerInfo(ControllerType.AC, Controller.CtrlVerMajor, Controller.CtrlVerMinor, Controller.CtrlVerRevision)
        End If
        If Controller.ControlType = ControllerType.Fan_Coil Then
            m_objControllerInfo = New ControllerInfo(ControllerType.Fan_Coil, Controller.CtrlVerMajor, Controller.CtrlVerMinor, Controller.CtrlVerRevision)
        End If
        If Controller.ControlType = ControllerType.Arad_Tornado Then
            m_objControllerInfo = New ControllerInfo(ControllerType.Arad_Tornado, Controller.CtrlVerMajor, Controller.CtrlVerMinor, Controller.CtrlVerRevision)
        End If
        If Controller.ControlType = ControllerType.Gate Then
            m_objControllerInfo = New ControllerInfo(ControllerType.Gate, Controller.CtrlVerMajor, Controller.CtrlVerMinor, Controller.CtrlVerRevision)
        End If
        If m_objControllerInfo Is Nothing Then
            m_objControllerInfo = Controller.ControllerInfo
        End If


    End Sub

    ''' <summary>
    ''' The controller fills its default main screen from the parameters manager. LoadMainScreenData
    ''' must have created that manager first.
    ''' </summary>
    Public Sub UpdateControllerMainScreenData()
        Controller.DefaultMainScreen(m_objMainScreenParametersManager)
    End Sub

#End Region


    ''' <summary>
    ''' Sets the save/load flag that FastMainScreenWaitForSaveLoadSettingToFinish checks through
    ''' SaveLoadSettingInProcess.
    ''' </summary>
    Private Sub SaveLoadSettingsProcessStart()
        m_boolSaveLoadSettingInProcess = True
    End Sub

    ''' <summary>
    ''' Clears the flag, which lets the fast main screen wait step move on to the alarms table.
    ''' </summary>
    Private Sub SaveLoadSettingsProcessEnd()
        m_boolSaveLoadSettingInProcess = False
    End Sub

#Region "Controller Overview Status"

    ''' <summary>
    ''' Spins on Monitor.TryEnter with 1 ms sleeps, checking cancellation on each pass, so a
    ''' cancelled token throws before the lock is taken. The lock is released in Finally. The event
    ''' is raised only after that, and only when no exception occurred and data was returned.
    ''' </summary>
    Private Sub UpdateFocusedControllerOverviewStatus(cancellationToken As CancellationToken, ByVal SelectedLanguage As Lang)
        cancellationToken.ThrowIfCancellationRequested()
        Dim boolOverviewCriticalErrorOccured As Boolean = False
        Dim isLocked = Monitor.TryEnter(m_objSyncLockObject)
        Do While (Not isLocked)

            System.Threading.Thread.Sleep(1)
            cancellationToken.ThrowIfCancellationRequested()
            isLocked = Monitor.TryEnter(m_objSyncLockObject)

        Loop
        Utilities.WriteLoggerFile("clsControllerManager", "UpdateFocusedControllerOverviewStatus", 0, 0, "After loop with lock checker.", 0, True)

        Dim overwViewStatusData As clsOverviewStatus = Nothing
        Try

            overwViewStatusData = Controller.ExportOverviewStatus(SelectedLanguage)
            ' IsControllerLocked is reported True only on the first update that finds the
            ' controller locked. IsControllerLockedEvent stops OnSystemLockedOK from firing again
            ' until that flag is cleared.
            If overwViewStatusData IsNot Nothing Then overwViewStatusData.IsControllerLocked = False

            If Controller.ControllerLocked AndAlso (Not Controller.IsControllerLockedEvent) Then
                Controller.IsControllerLockedEvent = True
                If overwViewStatusData IsNot Nothing Then overwViewStatusData.IsControllerLocked = True
                Utilities.WriteLoggerFile("clsControllerManager", "UpdateFocusedControllerOverviewStatus", 0, 0, "Controller is locked. Event is raised.", 0, config_set.DebugSet.LogRequestsHandling)
                OnSystemLockedOK(ControllerNumber, RoomNumber, True)
            End If

            If overwViewStatusData IsNot Nothing Then
                ' This runs before the siren fields below are read and only when status data
                ' exists, so a Nothing export skips both alarms and siren.
                ReadAlarmsThread("UpdateFocusedControllerOverviewStatus")

                ' Platinum controllers take the siren from the active alarm structure. All other
                ' types use the global alarm status.
                If Utilities.IsPLatinumFamily(Controller.ControlType) Then
                    If m_structActiveAlarm.IsSirenOnExist Then
                        Utilities.WriteLoggerFile("clsControllerManager", "UpdateFocusedControllerOverviewStatus", m_intControllerNumber, 0, String.Format("SIREN TRUE"), 0, True)
                        overwViewStatusData.SirenStatus = eSirenStatus.SIREN_ON
                    Else
                        Utilities.WriteLoggerFile("clsControllerManager", "UpdateFocusedControllerOverviewStatus", m_intControllerNumber, 0, String.Format("SIREN FALSE"), 0, True)
                        overwViewStatusData.SirenStatus = eSirenStatus.SIREN_OFF
                    End If
                Else
                    If m_structAlarm.Global_Alarm_Status = Alarm_Status.On Then
                        overwViewStatusData.SirenStatus = eSirenStatus.SIREN_ON
                    Else
                        overwViewStatusData.SirenStatus = eSirenStatus.SIREN_OFF
                    End If
                End If

            End If

        Catch ex As Exception
            ' Only the exception message is logged. Setting the flag stops OverviewStatusUpdated
            ' from being raised with partial data.
            Utilities.WriteErrorToFile("clsControllerManager", "UpdateFocusedControllerOverviewStatus", m_intControllerNumber, 0, "Error reading overview status data from controller: " + ex.Message)
            boolOverviewCriticalErrorOccured = True
        Finally
            Monitor.Exit(m_objSyncLockObject)
        End Try

        If Not boolOverviewCriticalErrorOccured AndAlso overwViewStatusData IsNot Nothing Then
            ' Cancellation is checked again after the lock is released, so a request cancelled
            ' while status was being read publishes nothing.
            cancellationToken.ThrowIfCancellationRequested()
            RaiseEvent OverviewStatusUpdated(m_intControllerNumber, RoomNumber, overwViewStatusData)
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Returns True only for the Platinum family. AC and Fan_Coil are forced to False even if they
    ''' count as Platinum, and every other type defaults to False.
    ''' </summary>
    Private Function CheckIsCacheAvailable() As Boolean
        Dim boolIsCacheAvailable As Boolean

        If Utilities.IsPLatinumFamily(Controller.ControlType) Then
            boolIsCacheAvailable = True
        End If
        Select Case Controller.ControlType
            Case ControllerType.AC
                boolIsCacheAvailable = False
            Case ControllerType.Fan_Coil
                boolIsCacheAvailable = False
        End Select

        Return boolIsCacheAvailable
    End Function
#Region "Background Cache Process"

    ''' <summary>
    ''' Queues Cache requests for cachable menus that are neither loaded at system start nor already
    ''' held as a cached table. Each queued menu ID is added to m_listIntBackgroundedCacheMenus.
    ''' That list is not cleared here, so repeated calls append to it, and the logged total includes
    ''' earlier entries. Without a MenuManager the method returns without queuing anything.
    ''' </summary>
    Public Overridable Sub InitBackgroundControllerCacheProcess()
        Utilities.WriteLoggerFile("clsControllerManager", "InitBackgroundControllerCacheProcess", m_intControllerNumber, 0, "Adding Background cache requests to queue.", 0, True)

        Try
            Dim listCacheIDs As List(Of Integer)
            Dim listCachableMenuIDs As List(Of Integer)

            If Controller.MenuManager Is Nothing Then
                Exit Sub
            End If
            listCacheIDs = Controller.MenuManager.CachableMenuIdsAtSystemStart
            listCachableMenuIDs = Controller.MenuManager.CachableMenuIds

            For menuIndex As Integer = 0 To listCachableMenuIDs.Count - 1
                If listCacheIDs.Contains(listCachableMenuIDs(menuIndex)) Then
                    Continue For
                End If
                Dim objTable As cTable = TableManager.GetCacheMenuTableObjectIfAvailable(listCachableMenuIDs(menuIndex))

                If objTable IsNot Nothing Then
                    Continue For
                End If
                Utilities.WriteLoggerFile("clsControllerManager", "InitBackgroundControllerCacheProcess", m_intControllerNumber, 0, String.Format("Add cache request to queue of menu number {0}", listCachableMenuIDs(menuIndex)), 0, True)
                CreateCacheRequest(listCachableMenuIDs(menuIndex), RNBL_TOKENID, clsRNBLEngine.eRequestKind.Cache)

                m_listIntBackgroundedCacheMenus.Add(listCachableMenuIDs(menuIndex))
            Next

            Utilities.WriteLoggerFile("clsControllerManager", "InitBackgroundControllerCacheProcess", m_intControllerNumber, 0, String.Format("DONE Adding Background cache requests to queue. Total Requests for house:{0}", m_listIntBackgroundedCacheMenus.Count), 0, True)

        Catch ex As Exception
            Utilities.WriteErrorToFile("clsControllerManager", "InitBackgroundControllerCache", m_intControllerNumber, 0, ex.Message)
        End Try

    End Sub


#End Region


    ''' <summary>
    ''' Registers the controller's history table menus first, then picks one cache path. Controllers
    ''' without cache load only the main screen cache. The others use the touch or web cache
    ''' depending on the interface configuration. ListHousesCached is passed on ByRef to whichever
    ''' path runs.
    ''' </summary>
    Public Overridable Sub InitControllerCache(ByRef ListHousesCached As List(Of Integer))
        Dim ListHistoryMneu As Dictionary(Of Integer, String)

        ListHistoryMneu = Controller.MenuManager.HistoryTableMenuItems
        historyUpdateMngObj.SetControllerHistoryTables(ListHistoryMneu)

        If Not CheckIsCacheAvailable() Then
            Me.InitMainScreenCache(ListHousesCached)
        Else
            If m_enumInterfaceConfiguration = eInterfaceConfiguration.Touch Then
                Me.InitTouchControllerCache(ListHousesCached)
            Else
                Me.InitWebControllerCache(ListHousesCached)
            End If
        End If
    End Sub

End Class
