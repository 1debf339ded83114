' Builds and starts up the site object, then tunes its screen refresh intervals and its gateway
' watchdog. The constructor applies the interface configuration and GUI settings, copies port,
' baud rate and writable folder into config_set, writes the log header, lays out the folders,
' builds the error table and creates the communication layer. Refresh intervals are read from app
' settings with lower bounds. A background idle loop swaps them for longer idle values, and
' ResetMainScreenIdleStopper restores them; both sides share m_objMainScreenRefreshIntervalLock.
' For the gateway configuration, a repeating timer raises a cold-start event if it elapses before
' being restarted. InitCommandsRequestsWatchDogTimer needs SetScreensInterval to have run first,
' since the timer period comes from values set there.
Imports Communication
Imports System.IO
Imports System.Threading
Imports System.Reflection
Imports ValbeTix.modGlobals
Imports Newtonsoft.Json
Imports CSharpLibraries
Imports GatewayCommObjects.WriteMessageContainer
Imports Smart_Tables
Imports System.Security.Permissions
Imports ValbeTix.clsExecuteCommands
Imports ValbeTix.clsRequestObject
Imports ValbeTix.clsResponse
Imports ValbeTix.clsShowTree
Imports GatewayCommObjects.clsWriteDataToController
Imports System.Collections.Concurrent
Imports GatewayCommObjects.clsGatewayConstants
Imports DalnoMex
Imports DalnoMex.clsEventsManager
Imports DalnoMex.Utilities
Imports DalnoMex.modConsts
Imports DalnoMex.LanguageCollection
Imports DalnoMex.clsAddAssumptionMessageChose
Imports DalnoMex.RNBL_ERRORS_CODES
Imports System.Deployment.Application
Imports System.Configuration
Imports DalnoMex.PingControllersStates
Imports DalnoMex.SearchProcessStates
Imports ValbeTix.clsControllerManager
Imports DalnoMex.ComponentCommands
Imports DalnoMex.ComponenetLevels
Imports GatewayCommObjects


Partial Friend Class clsSite
    Implements IDisposable

#Region "Fields"
    ''' <summary>
    ''' Error table named "Errors" whose untyped columns come, in order, from
    ''' m_listStrReturnErrorTableColumn; the columns are added in the constructor.
    ''' </summary>
    Private m_dtErrorsForGUI As DataTable
    ''' <summary>
    ''' Created only by InitCommandsRequestsWatchDogTimer, so it stays Nothing in every
    ''' configuration except RNBL_GATEWAY.
    ''' </summary>
    Private m_objCommandsRequestsWatchDogTimerLock As Object
    ''' <summary>
    ''' Exists only for RNBL_GATEWAY. It is set to Nothing once a cold start is raised, and after
    ''' that RestartCommandsRequestsWatchDogTimer does nothing.
    ''' </summary>
    Private m_objCommandsRequestsWatchDogTimer As System.Timers.Timer
    Private m_boolSearchProcessAborted As Boolean = False

    ''' <summary>
    ''' Delegate instances are created once per object, so every use of these fields refers to the
    ''' same delegate.
    ''' </summary>
    Private ReadOnly m_actionConnectionComplete As Action(Of Object) = Sub(a) Me.HandleConnectionProccessComplete(a)
    Private ReadOnly m_actionDisconnectionComplete As Action(Of Object) = Sub(a) Me.HandleDisconnectionProccessComplete(a)
    Private ReadOnly m_actionConnectionShutdown As Action(Of Object) = AddressOf Me.HandleConnectionShutDown

    Private m_arrayIntDefaultTransporterDelayTime As New List(Of Integer)
    Private m_boolCommunicationTestInProcess As Boolean = False

    Private m_objSyncLockObject As New Object
    Private m_boolStopSearchProcess As Boolean = False
    Private m_boolApplicationEndRequest As Boolean = False
    Private m_boolCommunicationDeviceChanged As Boolean = False
    ''' <summary>
    ''' Column names of m_dtErrorsForGUI; the list order is the column order.
    ''' </summary>
    Private m_listStrReturnErrorTableColumn As New List(Of String)(New String() {"ErrorCode", "DateTime", "ErrorDescription", "ErrorDescriptionLang", "ErrorMessage", "ErrorMessageLang"})

    Private m_boolSearchInProcess As Boolean = False
    Friend _objCurrentRequestWorks As ConnectionOfRNBLObjectAndRequest

    Private m_boolFullRescan As Boolean = True
    Friend m_boolAllowAutoTranslationActions As Boolean
    Private m_boolDoneLoadingControllers As Boolean = False
    Friend m_listRemovedControllers As New List(Of Integer)

    Private m_boolIsLoadingDashboard As Object = False


    Private m_listControllersLoading As New Dictionary(Of Integer, ControllerManagerContainer)
    Private m_objMainScreenRefreshIntervalLock As New Object
    ''' <summary>
    ''' Set to True on disposal; it ends the idle loop and blocks watchdog restarts.
    ''' </summary>
    Private m_disposed As Boolean = False

#End Region
#Region "methods"

    ''' <summary>
    ''' Order matters here: the GUI config is set before CreateObjectReferences, whose folder setup
    ''' reads WorkingFolder. config_set is read only after LoadApplicationConfig_Set has run.
    ''' </summary>
    Friend Sub New(Configuration As eInterfaceConfiguration, GUIConfigSet As GUIConfig)


        m_enumInterfaceConfiguration = Configuration
        dicControllerManagers = New clsMngIns_ControllersManagerDictionary

        m_objRequestQueue = New clsRequestQueueManager()

        SetGUIConfig(GUIConfigSet)
        ' Default of 4. SetScreensInterval may replace it from app settings and raises anything
        ' below 3 to 3.
        NumberOfPingsAttempt = 4
        RegisterForEvents()
        CreateObjectReferences()
        LoadApplicationConfig_Set()
        Dim strVersionNumbers = String.Format("{0:0}", Assembly.GetExecutingAssembly().GetName().Version.Major) + "." +
                                String.Format("{0:00}", Assembly.GetExecutingAssembly().GetName().Version.Minor) + "." +
                           String.Format("{0:00}", Assembly.GetExecutingAssembly().GetName().Version.Revision)
        If Assembly.GetExecutingAssembly().GetName().Version.Build > 0 Then
            strVersionNumbers &= " Build " + String.Format("{0:00}", Assembly.GetExecutingAssembly().GetName().Version.Build)
        End If
        InitLogger(Assembly.GetExecutingAssembly().GetName().Name, strVersionNumbers, 4, config_set.DebugSet.ActivateLogger)
        Try
            ' Writes a warning with the process id and the caller's stack to the Windows
            ' Application event log. Any exception is swallowed, so construction goes on even if
            ' the entry can't be written.
            EventLog.WriteEntry("Application", $"clsSite,ctor,pid:{Process.GetCurrentProcess().Id}, stack: {New StackTrace().ToString}", EventLogEntryType.Warning, 9999)
        Catch ex As Exception

        End Try
        ' On touch configurations, the farm name becomes the configuration enum's name.
        If IsTouch Then
            m_objGUIConfig.FarmName = m_enumInterfaceConfiguration.ToString()
        End If
        config_set.global_set(config_set.comm_set.conn_type) = m_objGUIConfig.FarmName
        ' The GUI port replaces the stored one only when it is non-empty and different, and each
        ' change is saved at once. A change to both port and baud rate therefore saves twice.
        If config_set.comm_set.port_name <> m_objGUIConfig.COM_PORT And m_objGUIConfig.COM_PORT <> String.Empty Then
            config_set.comm_set.port_name = m_objGUIConfig.COM_PORT
            config_set.Save()
        End If

        ' Only a positive GUI baud rate that differs from the stored one is taken.
        If config_set.comm_set.baud_rate <> m_objGUIConfig.Baudrate And m_objGUIConfig.Baudrate > 0 Then
            config_set.comm_set.baud_rate = m_objGUIConfig.Baudrate
            config_set.Save()
        End If

        config_set.global_set.GlobalFolderAvailbleForWritingFiles = m_objGUIConfig.GlobalFolderAvailbleForWritingFiles

        WriteLoggerFile("clsSite", "ctor", 0, 0, $"m_objGUIConfig.globalpath path set to {m_objGUIConfig.GlobalFolderAvailbleForWritingFiles}, site global path set to {config_set.global_set.GlobalFolderAvailbleForWritingFiles}", 0, True, True, "", False, True, "", True)

        m_dtErrorsForGUI = New DataTable("Errors")
        For Each strTableName In m_listStrReturnErrorTableColumn
            m_dtErrorsForGUI.Columns.Add(strTableName)
        Next
        ResetTransporterDeviceDelayTime()
        CreateCommunicationLayer()
        m_dicHousesStatuses = New Dictionary(Of Integer, clsHouseStatus)
        WriteLoggerFile("clsSite", "ctor", 0, 0, "Parsi-ProtocolInboxFolder: " + GUIConfigSet.GatewayInboxFolder)
        Utilities.InitPerformanceLogger(config_set.comm_set.IsPerformanceLoggerActive)
        SetScreensInterval()
        ' The idle stopper must exist before CheckIfMainScreenIdle or ResetMainScreenIdleStopper
        ' use it.
        m_mainScreenIdleStopper = New Stopwatch
        m_FastMainScreenStopper = New Stopwatch
        m_MainScreenStopper = New Stopwatch
        ConvertHistoryFilesIfRequired()
    End Sub

    ''' <summary>
    ''' Acts only for RNBL_GATEWAY. The period is the idle main-screen interval times the
    ''' multiplier; for example, 120000 × 3 gives 360000 ms. With AutoReset, the timer fires again
    ''' each period unless it is restarted or stopped.
    ''' </summary>
    Public Sub InitCommandsRequestsWatchDogTimer()
        If InterfaceConfiguration = eInterfaceConfiguration.RNBL_GATEWAY Then
            m_objCommandsRequestsWatchDogTimerLock = New Object
            m_objCommandsRequestsWatchDogTimer = New System.Timers.Timer(IdleMainScreenRefreshIntervalInMs *
                                                                  RNblControllerWatchDogMultiplier)
            AddHandler m_objCommandsRequestsWatchDogTimer.Elapsed, Sub() RaiseColdStartEventDueNoNewCommands()
            m_objCommandsRequestsWatchDogTimer.AutoReset = True
            m_objCommandsRequestsWatchDogTimer.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' SetFolderForDebugAndTouch runs last here and relies on m_objGUIConfig, which the constructor
    ''' sets first.
    ''' </summary>
    Private Sub CreateObjectReferences()
        EventManagerObj = New clsEventsManager
        m_objCommunication = New CommunicationManager
        m_objSearchList = New LinkedList(Of Integer)
        m_dtDataForGUI = New DataTable
        m_dsDataForGUI = New DataSet()
        SetFolderForDebugAndTouch()
    End Sub

    ''' <summary>
    ''' Each value may be overridden from AppSettingsDictionary and is then raised to a floor: main
    ''' 15000, idle 30000, idle main 120000, idle fast 60000, pings 3. For example, a main setting
    ''' of 5000 becomes 15000. The base main and fast values are kept in the m_int fields so the
    ''' idle logic can restore them. If an exception occurs, it is logged and the values after it
    ''' keep what they had.
    ''' </summary>
    Private Sub SetScreensInterval()
        Dim tmpString = vbCrLf + vbTab
        Try
            Dim tmpInt As Integer

            If m_objGUIConfig.AppSettingsDictionary.TryGetValue("MainScreenRefreshIntervalInMs", tmpInt) Then
                MainScreenRefreshIntervalInMs = tmpInt
            End If
            If MainScreenRefreshIntervalInMs < 15000 Then
                MainScreenRefreshIntervalInMs = 15000
            End If
            m_intMainScreenRefreshIntervalInMs = MainScreenRefreshIntervalInMs
            tmpString += "MainScreenRefreshIntervalInMs = " + MainScreenRefreshIntervalInMs.ToString + vbCrLf + vbTab

            If m_objGUIConfig.AppSettingsDictionary.TryGetValue("FastMainScreenRefreshIntervalInMs", tmpInt) Then
                FastMainScreenRefreshIntervalInMs = tmpInt
            End If
            ' Fast interval differs from the others: any value of 900 or less jumps to 1500, so
            ' 800 becomes 1500 while 1000 stays 1000.
            If FastMainScreenRefreshIntervalInMs <= 900 Then
                FastMainScreenRefreshIntervalInMs = 1500
            End If
            m_intFastMainScreenRefreshIntervalInMs = FastMainScreenRefreshIntervalInMs
            tmpString += "FastMainScreenRefreshIntervalInMs = " + FastMainScreenRefreshIntervalInMs.ToString + vbCrLf + vbTab

            If m_objGUIConfig.AppSettingsDictionary.TryGetValue("MainScreenIdleIntervalInMs", tmpInt) Then
                MainScreenIdleIntervalInMs = tmpInt
            End If
            If MainScreenIdleIntervalInMs < 30000 Then
                MainScreenIdleIntervalInMs = 30000
            End If
            tmpString += "MainScreenIdleIntervalInMs = " + MainScreenIdleIntervalInMs.ToString + vbCrLf + vbTab

            If m_objGUIConfig.AppSettingsDictionary.TryGetValue("IdleMainScreenRefreshIntervalInMs", tmpInt) Then
                IdleMainScreenRefreshIntervalInMs = tmpInt
            End If
            If IdleMainScreenRefreshIntervalInMs < 120000 Then
                IdleMainScreenRefreshIntervalInMs = 120000
            End If
            tmpString += "IdleMainScreenRefreshIntervalInMs = " + IdleMainScreenRefreshIntervalInMs.ToString + vbCrLf + vbTab

            If m_objGUIConfig.AppSettingsDictionary.TryGetValue("IdleFastMainScreenRefreshIntervalInMs", tmpInt) Then
                IdleFastMainScreenRefreshIntervalInMs = tmpInt
            End If
            If IdleFastMainScreenRefreshIntervalInMs < 60000 Then
                IdleFastMainScreenRefreshIntervalInMs = 60000
            End If

            tmpString += "IdleFastMainScreenRefreshIntervalInMs = " + IdleFastMainScreenRefreshIntervalInMs.ToString + vbCrLf + vbTab


            ' The multiplier has no floor here.
            If m_objGUIConfig.AppSettingsDictionary.TryGetValue("RNblControllerWatchDogMultiplier", tmpInt) Then
                RNblControllerWatchDogMultiplier = tmpInt
            End If


            If m_objGUIConfig.AppSettingsDictionary.TryGetValue("NumberOfPingsAttempt", tmpInt) Then
                NumberOfPingsAttempt = tmpInt
            End If
            If NumberOfPingsAttempt < 3 Then
                NumberOfPingsAttempt = 3
            End If
            tmpString += "NumberOfPingsAttempt = " + NumberOfPingsAttempt.ToString + vbCrLf + vbTab


            WriteLoggerFile("clsSite", "SetScreensInterval", 0, 0, "Setting Read From File are:" + tmpString, 0, True, False, "", False, True, "", False)
        Catch ex As Exception
            WriteErrorToFile("clsSite", "SetScreensInterval", 0, 0, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Restarts the idle countdown whenever the main screen is used. If the site was idle, it first
    ''' leaves the idle state and restores the base intervals. It runs under the same lock as the
    ''' idle loop, so a check and a reset can't interleave.
    ''' </summary>
    Private Sub ResetMainScreenIdleStopper()
        If Not IsTouch Then
            SyncLock m_objMainScreenRefreshIntervalLock
                If m_boolIsMainScreenIdle Then
                    m_boolIsMainScreenIdle = False
                    ResetMainScreenRefreshInterval()
                End If
                m_mainScreenIdleStopper.Reset()
                m_mainScreenIdleStopper.Start()
            End SyncLock
        End If
    End Sub

    ''' <summary>
    ''' Each controller manager checks its own lock state in turn.
    ''' </summary>
    Public Sub CheckIfSystemLocked()
        For Each objControllerManager As clsControllerManager In dicControllerManagers.LstManagers
            Dim tmpObj = objControllerManager
            tmpObj.CheckIsControllerLocked()
        Next
    End Sub

    Public Sub CheckIfMainScreenIdle()
        ' The task is created only once. It loops until the site is disposed, and touch
        ' configurations never track idleness.
        If Not IsTouch AndAlso m_objMainScreenIdleTask Is Nothing Then
            m_objMainScreenIdleTask = Task.Run(Sub()
                                                   ' Start has no effect on a stopwatch that is already
                                                   ' running.
                                                   m_mainScreenIdleStopper.Start()
                                                   While Not m_disposed
                                                       ' The 100 ms sleep is made outside the lock, so
                                                       ' ResetMainScreenIdleStopper gets the lock between passes.
                                                       SyncLock m_objMainScreenRefreshIntervalLock
                                                           ' Reset also stops the stopwatch, so its elapsed
                                                           ' time stays 0 until ResetMainScreenIdleStopper
                                                           ' starts it again. As a result,
                                                           ' ProlongMainScreenRefreshInterval runs once per
                                                           ' idle spell and not every 100 ms.
                                                           If m_mainScreenIdleStopper.ElapsedMilliseconds >=
                                                              MainScreenIdleIntervalInMs Then
                                                               m_mainScreenIdleStopper.Reset()
                                                               m_boolIsMainScreenIdle = True
                                                               ProlongMainScreenRefreshInterval()
                                                           End If
                                                       End SyncLock
                                                       Threading.Thread.Sleep(100)
                                                   End While
                                               End Sub)
        End If
    End Sub

    ''' <summary>
    ''' Restarts the countdown from the full interval by stopping and starting the timer. The field
    ''' is checked outside the lock, and the null-conditional calls inside still cover it being set
    ''' to Nothing between the check and the lock.
    ''' </summary>
    Private Sub RestartCommandsRequestsWatchDogTimer()
        If IsColdStart Then
            StopCommandsRequestsWatchDog()
        End If
        If Not m_disposed AndAlso Not m_objCommandsRequestsWatchDogTimer Is Nothing Then
            SyncLock (m_objCommandsRequestsWatchDogTimerLock)
                m_objCommandsRequestsWatchDogTimer?.Stop()
                m_objCommandsRequestsWatchDogTimer?.Start()
                WriteLoggerFile("clsSite", "RestartCommandsRequestsWatchDogTimer", 0, 0,
                                $"WatchDogTimer in clsSite was reset. Thread id: {Thread.CurrentThread.ManagedThreadId}.",
                                0, config_set.DebugSet.LogRequestsHandling)
            End SyncLock
        End If
    End Sub

    ''' <summary>
    ''' Runs on each timer elapse. With a switch relay, it only restarts the timer and logs, and no
    ''' cold start happens. Otherwise it tears the timer down for good, cancels the controllers'
    ''' main-screen processes, sets IsColdStart and raises CombinedRawDataEvent.
    ''' </summary>
    Private Sub RaiseColdStartEventDueNoNewCommands()
        If IsSwitchRelay Then
            RestartCommandsRequestsWatchDogTimer()
            WriteLoggerFile("Site", "RaiseColdStartEventDueNoNewCommands", 0, 0, "IsSwitchRelay = True", 0, True, False)
        Else
            ' Disposing under the same lock that RestartCommandsRequestsWatchDogTimer takes keeps
            ' a concurrent restart from touching a disposed timer. It also leaves the restart with
            ' Nothing to act on.
            SyncLock m_objCommandsRequestsWatchDogTimerLock
                m_objCommandsRequestsWatchDogTimer?.Stop()
                m_objCommandsRequestsWatchDogTimer?.Dispose()
                m_objCommandsRequestsWatchDogTimer = Nothing
            End SyncLock

            WriteLoggerFile("clsSite", "RaiseColdStartEventDueNoNewCommands", 0, 0, "Before CancelControllersMainScreensProcesses", 0, True, False)

            CancelControllersMainScreensProcesses()
            IsColdStart = True

            WriteLoggerFile("Site", "RaiseColdStartEventDueNoNewCommands", 0, 0, "IsColdStart = True", 0, True, False)
            EventManagerObj.Raise_Event(Events.CombinedRawDataEvent, New List(Of Object) From {1, -1}, 0, Nothing, 0, "RaiseColdStartEventDueNoNewCommands")
        End If
    End Sub

    ''' <summary>
    ''' Switches both intervals to their idle values. The base values stay in the m_int fields for
    ''' ResetMainScreenRefreshInterval.
    ''' </summary>
    Private Sub ProlongMainScreenRefreshInterval()
        Dim strLogMessage =
                $"Prolongs main screen and fast main screen read interval in ms, because nobody asked main screen for {MainScreenIdleIntervalInMs} ms."
        WriteLoggerFile("clsSite", "ProlongMainScreenRefreshInterval", 0, 0, strLogMessage)
        MainScreenRefreshIntervalInMs = IdleMainScreenRefreshIntervalInMs
        FastMainScreenRefreshIntervalInMs = IdleFastMainScreenRefreshIntervalInMs
    End Sub

    ''' <summary>
    ''' Restores the values that SetScreensInterval captured after applying its floors.
    ''' </summary>
    Private Sub ResetMainScreenRefreshInterval()
        MainScreenRefreshIntervalInMs = m_intMainScreenRefreshIntervalInMs
        FastMainScreenRefreshIntervalInMs = m_intFastMainScreenRefreshIntervalInMs
    End Sub

    ''' <summary>
    ''' Per-install folders hang off WorkingFolder, normalised by GetFullPath; for example,
    ''' WorkingFolder W gives W\Logs\ and W\History\. Language, metadata, DB and Xml folders sit
    ''' under a "Data" folder beside the executing assembly.
    ''' </summary>
    Private Sub SetFolderForDebugAndTouch()
        Try
            ApplicationDataFolder = m_objGUIConfig.WorkingFolder + "\"
            ApplicationDataFolder = Path.GetFullPath(ApplicationDataFolder)
            Dim strDataFolderPath As String
            Dim strAssemblyCodeBase = Assembly.GetExecutingAssembly.GetName.CodeBase
            Dim uriApp As New Uri(strAssemblyCodeBase)
            Dim strApplicationFolder = Path.GetDirectoryName(uriApp.LocalPath)
            ' If the assembly path has no directory name, the data prefix is empty, so those
            ' folders become relative paths such as "LanguageFiles\".
            strDataFolderPath = If(strApplicationFolder Is Nothing, "", Path.Combine(strApplicationFolder, "Data") + "\")
            LanguageFolder = strDataFolderPath + "LanguageFiles\"
            SettingFolder = ApplicationDataFolder + "Setting\"
            MetadataFolder = strDataFolderPath + "Setting\Metadata\"
            DBFolder = strDataFolderPath + "DB\"
            HistoryFolder = ApplicationDataFolder + "History\"
            LogsFolder = ApplicationDataFolder + "Logs\"
            OfflineFolder = ApplicationDataFolder + "Offline\"
            SkinFolder = ApplicationDataFolder + "Skins\"
            ManualsFolder = ApplicationDataFolder + "Manuals\"
            UpdateFolder = ApplicationDataFolder + "Update\"
            SpecialSkinFolder = SkinFolder + "Skin"
            TestingFolder = ApplicationDataFolder + "Testing\"
            XMLFolder = strDataFolderPath + "Xml\"
            ' Each GUI folder left as Nothing gets a default under ApplicationDataFolder.
            If m_objGUIConfig.ProtocolInboxFolder Is Nothing Then m_objGUIConfig.ProtocolInboxFolder = ApplicationDataFolder + "Parser_InBox\"
            If m_objGUIConfig.ProtocolOutboxFolder Is Nothing Then m_objGUIConfig.ProtocolOutboxFolder = ApplicationDataFolder + "Parser_Outbox\"
            If m_objGUIConfig.ProtocolErrorFolder Is Nothing Then m_objGUIConfig.ProtocolErrorFolder = ApplicationDataFolder + "Parser_Dumped\"
            If m_objGUIConfig.ProtocolCompleteFolder Is Nothing Then m_objGUIConfig.ProtocolCompleteFolder = ApplicationDataFolder + "Parser_Complete\"
            If m_objGUIConfig.GatewayInboxFolder Is Nothing Then m_objGUIConfig.GatewayInboxFolder = ApplicationDataFolder + "GW_InBox\"
            If m_objGUIConfig.GatewayOutboxFolder Is Nothing Then m_objGUIConfig.GatewayOutboxFolder = ApplicationDataFolder + "GW_Outbox\"
            If m_objGUIConfig.GatewayErrorFolder Is Nothing Then m_objGUIConfig.GatewayErrorFolder = ApplicationDataFolder + "GW_Dumped\"
            If m_objGUIConfig.GatewayCompleteFolder Is Nothing Then m_objGUIConfig.GatewayCompleteFolder = ApplicationDataFolder + "GW_Complete\"
            ' The site's Protocol*Folder values are taken from the Gateway* GUI settings, not from
            ' the Protocol* ones set just above.
            ProtocolInboxFolder = m_objGUIConfig.GatewayInboxFolder
            ProtocolOutboxFolder = m_objGUIConfig.GatewayOutboxFolder
            ProtocolErrorFolder = m_objGUIConfig.GatewayErrorFolder
            ProtocolCompleteFolder = m_objGUIConfig.GatewayCompleteFolder
#If Not Debug Then
            ' Compiled only into non-Debug builds, so the logs folder may move after the defaults
            ' above are set.
            SetLogsAndSettingsPath()
#End If


            ' One Try covers every creation, so the first failure skips all remaining folders and
            ' is only logged.
            If Not Directory.Exists(LanguageFolder) Then Directory.CreateDirectory(LanguageFolder)
            If Not Directory.Exists(SettingFolder) Then Directory.CreateDirectory(SettingFolder)
            If Not Directory.Exists(MetadataFolder) Then Directory.CreateDirectory(MetadataFolder)
            If Not Directory.Exists(DBFolder) Then Directory.CreateDirectory(DBFolder)
            If Not Directory.Exists(HistoryFolder) Then Directory.CreateDirectory(HistoryFolder)
            If Not Directory.Exists(LogsFolder) Then Directory.CreateDirectory(LogsFolder)
            If Not Directory.Exists(OfflineFolder) Then Directory.CreateDirectory(OfflineFolder)
            If Not Directory.Exists(SkinFolder) Then Directory.CreateDirectory(SkinFolder)
            If Not Directory.Exists(ManualsFolder) Then Directory.CreateDirectory(ManualsFolder)
            If Not Directory.Exists(UpdateFolder) Then Directory.CreateDirectory(UpdateFolder)
            If Not Directory.Exists(SpecialSkinFolder) Then Directory.CreateDirectory(SpecialSkinFolder)
            If Not Directory.Exists(TestingFolder) Then Directory.CreateDirectory(TestingFolder)
            If Not Directory.Exists(XMLFolder) Then Directory.CreateDirectory(XMLFolder)
            If Not Directory.Exists(ProtocolInboxFolder) Then Directory.CreateDirectory(ProtocolInboxFolder)
            If Not Directory.Exists(ProtocolOutboxFolder) Then Directory.CreateDirectory(ProtocolOutboxFolder)
            If Not Directory.Exists(ProtocolCompleteFolder) Then Directory.CreateDirectory(ProtocolCompleteFolder)
            If Not Directory.Exists(ProtocolErrorFolder) Then Directory.CreateDirectory(ProtocolErrorFolder)
        Catch ex As Exception
            WriteErrorToFile("clsSite", "SetFolderForDebugAndTouch", 0, 0, $"There was a problem creating directory: {ex.ToString}")
        End Try
    End Sub

    ''' <summary>
    ''' Acts only when a D: drive exists. It then creates a Logs folder under the global writable
    ''' folder and points LogsFolder there. Any failure is logged, and LogsFolder keeps its earlier
    ''' value if the creation throws.
    ''' </summary>
    Private Shared Sub SetLogsAndSettingsPath()
        Try
            If Directory.Exists("D:\") Then
                Directory.CreateDirectory($"{Global_Folder_Availble_For_Writing_Files}Logs\")
                LogsFolder = $"{Global_Folder_Availble_For_Writing_Files}Logs\"
            End If
        Catch ex As Exception
            WriteErrorToFile("clsSite", "SetLogsAndSettingsPath", 0, 0, $"There was a problem creating logs folder on drive D: {ex.ToString}.")
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether a debugger is attached to the process.
    ''' </summary>
    Private Function RunFromVSDebugger() As Boolean
        If Debugger.IsAttached Then
            Return True
        Else
            Return False
        End If
    End Function
#End Region

End Class
