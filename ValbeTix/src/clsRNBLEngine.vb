' Acts as the single entry point between a host GUI and the site layer: it builds a clsSite from
' the GUI settings, subscribes to that site's events and to the shared EventManagerObj events, and
' re-raises them as its own public events through RaiseEventsToGUI, which also tracks the current
' system state. Public request methods fill the shared m_objRequestDetails under a SyncLock, turn
' it into an RNBLRequest with CreateRequest (one RequestProperties per target house) and pass it
' to m_objSite. Startup runs InitializeFarm or ReScanFarm, then ConnectToLocalDevice, then
' ConnectRequestResultCallback, which starts Search or SearchRange. Ping and load events then fill
' the found-house maps until OnLoadControllersProcessDone requests the layouts, and readiness is
' raised from RNBLReady. A background thread, handed to the site as a delegate, repeats partial
' rescans of the site's removed controllers while GUI state notifications are filtered.
#Region "Imports"

Imports System.Threading
Imports System.Configuration
Imports System.Collections.Concurrent
Imports DalnoMex
Imports DalnoMex.Utilities
Imports Communication
Imports Newtonsoft.Json

#End Region

Partial Public Class clsRNBLEngine : Implements IDisposable
	Private Const MAIN_SCREEN_TABLE As Integer = 0
	''' <summary>
	''' Token ID put on the requests the engine issues for itself (search, layouts) and used as the
	''' log source name by several handlers.
	''' </summary>
	Private Const RNBL_TOKENID As String = "RNBL"

#Region "Declarations"

	''' <summary>
	''' Declared WithEvents, but its handlers are attached by AddHandler in
	''' RegisterForclsSiteEvents. It is created only when ConstructorInitialization finds a valid
	''' configuration, and most public methods call into it without a Nothing check.
	''' </summary>
	Private WithEvents m_objSite As clsSite
	''' <summary>
	''' The request most recently built by CreateRequest, which is its only writer. Callers that
	''' need the ID of the request they just queued read it straight after building, before any
	''' other request method can overwrite it.
	''' </summary>
	Private m_objRequest As RNBLRequest
	''' <summary>
	''' Scratch builder that every request method refills, and also the object those methods
	''' SyncLock on, so building and queueing a request is serialised across threads.
	''' </summary>
	Private m_objRequestDetails As New RequestDetails
	''' <summary>
	''' This one notification object and the list below are reused for every error, message and
	''' warning raise. Each raise clears the list and refills it with the same object, so a handler
	''' that needs the contents later must copy them.
	''' </summary>
	Private m_objSystemNotification As New clsSystemNotification
	Private m_listObjSystemNotification As New List(Of clsSystemNotification)
	Private m_enumConfiguration As eInterfaceConfiguration = eInterfaceConfiguration.TOUCH ' Whether touch or Velvono_Net
	''' <summary>
	''' IDs of requests the engine itself issued (the startup search and the layout requests),
	''' appended right after each is built.
	''' </summary>
	Private m_listStrRequestsToIgnore As New List(Of String)

	Private m_objGUIConfig As GUIConfig
	''' <summary>
	''' Set to True by every initialize and rescan entry point. ConnectRequestResultCallback starts
	''' a search only when it is True, so a connect that no rescan path prepared does not search.
	''' </summary>
	Private m_boolStartSearchProcess As Boolean = False

	''' <summary>
	''' if we search specific controllers by controllerNumber, it should contain the list of controllers.
	''' </summary>
	''' <remarks></remarks>
	Private m_listHouseSearchNumbers As List(Of Integer)


	''' <summary>
	''' if we search hosue range, we define m_intHousesSearchRange. 
	''' in backend we convert it to list of controllers in m_listHouseSearchNumbers 
	''' </summary>
	''' <remarks></remarks>
	Private m_intHousesSearchRange As Integer

	''' <summary>
	''' This is the search range for single house connected per touch.
	''' </summary>
	''' <remarks></remarks>
	Private m_intMaxHousesInSite As Integer


	''' <summary>
	''' Houses whose controllers finished loading, keyed by house number. A full rescan clears it,
	''' and OnLoadControllerDoneOK either adds to it (full scan) or only replaces entries it already
	''' holds (partial scan).
	''' </summary>
	Private m_listExistingHouses As ConcurrentDictionary(Of Integer, clsScanedHouse)
	''' <summary>
	''' Chosen by the constructor used, and read by ConnectRequestResultCallback to pick Search
	''' (explicit house list) or SearchRange (house count).
	''' </summary>
	Private m_enumSearchMode As SearchMode

	''' <summary>
	''' Houses that answered a ping, keyed by house number, with their rooms. OnPingOK adds to it,
	''' OnLoadControllerFailed removes from it, and its count at OnLoadControllersProcessDone
	''' decides between layout requests and an empty-site state.
	''' </summary>
	Private m_listFoundHouses As ConcurrentDictionary(Of Integer, clsHouseStatus)
	''' <summary>
	''' A value other than Nothing means a COM test is in progress; RunComTest refuses to start
	''' another, and the completion handler sets it back to Nothing before reporting.
	''' </summary>
	Private m_objComTestCommunication As Communication.CommunicationManager
	Private m_intComTestHouseNumber As Integer
	Private m_objComTestCallback As Object
	Private m_objComTestResult As clsComTestResult

	''' <summary>
	''' Set by StartMainScreenReadProcess so the main-screen manager starts once. Rescans reset it
	''' so the next main-screen or comparison table request starts the manager again.
	''' </summary>
	Private m_boolisMainScreenProcessRunning As Boolean = False
	''' <summary>
	''' Created only for the TOUCH configuration; see InitKeepAliveTimer.
	''' </summary>
	Private m_objKeepAliveTimer As System.Timers.Timer

	''' <summary>
	''' These four bytes are the keys of dicMainScreenCommandRequest. They match the MenuID values
	''' GetTable routes specially (0, 1, 2), and 3 stands for every other table.
	''' </summary>
	Private Const MAIN_SCREEN_REQUEST As Byte = 0
	Private Const FAST_MAIN_SCREEN_REQUEST As Byte = 1
	Private Const COMPARISON_REQUEST As Byte = 2
	Private Const TABLE_MENU_REQUEST As Byte = 3

	''' <summary>
	''' Toggle state for the GetTableForEmbedded polling loop: the flag says whether a loop is
	''' running, and the source and token below stop it.
	''' </summary>
	Public IsBoomRunning As Boolean = False
	Public m_objBoomButtonCancelToken As CancellationTokenSource = New CancellationTokenSource
	Public token As CancellationToken

	''' <summary>
	''' indicate whether full rescan was performed or just scan of several houses
	''' </summary>
	''' <remarks></remarks>

	Private m_isFullRescan As Boolean = True

	''' <summary>
	''' the curent state (ie connection,scan, ready..) of the whole farm (i.e. the touch of the farm) 
	''' </summary>
	''' <remarks></remarks>
	Private m_SystemState As eSystemStates = eSystemStates.Connecting

	''' <summary>
	''' When set to TRUE, the GUI will not get any state change notifications of type "Connecting", "Scanning"..
	'''  it is used in background scan when we actually already  with connect all the controllers
	'''  "Background_Ready" indicates when background actions ended.
	''' </summary>
	''' <remarks></remarks>
	Private m_bDisableSystemStateChangeGuiNotifications As Boolean = False

	''' <summary>
	''' Se after background scan ends, in order to prevent a continuous loop of background rescan, 
	''' we set this stop watch in order to make sure the background is indeed sleeping at least BackgroundScanIntervalms .
	''' m_stopwatchBackgroundScanFinished is set when background paused with state "Background_Ready" 
	''' </summary>
	''' <remarks></remarks>
	Private m_stopwatchBackgroundScanFinished As New Stopwatch

#End Region
#Region "RNBL Events"

	''' <summary>
	''' Raised through RaiseSystemStateChangedEvent. During a background rescan RaiseEventsToGUI
	''' drops Connecting states and turns the idle states into BackgroundReady before they get here.
	''' </summary>
	Public Event OnSystemStateChanged(ByVal enumNewState As eSystemStates)
	Public Event OnTouchReady(ByVal TouchControllerInfo As ControllerInfo)
	Public Event OnAlarmChanged(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal lsAlarm As List(Of AlarmData))
	Public Event OnControllerDTChanged(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal OverviewStatus As clsOverviewStatus)
	Public Event OnTempReminderMsgShow(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal TempReminderMsg As clsTempReminderStatus)
	Public Event OnWarningMsgShow(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal WarningMsg As clsWarningStatus)
	Public Event OnTableExitEditMode(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal TokenID As String, ByVal TableID As Integer)
	Public Event OnMenuChange(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal Menu As clsMenuItem)
	Public Event OnSiteControllersReady(ByVal SiteControllers As Dictionary(Of Integer, clsControllerLayout))
	Public Event OnControllerLockChanged(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal IsLocked As Boolean)
	''' <summary>
	''' The list argument comes from the shared m_listObjSystemNotification for error, message and
	''' warning notifications, and is a fresh list for cold start and disconnection notifications.
	''' </summary>
	Public Event OnSystemNotification(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal TokenID As String, ByVal lsNotification As List(Of clsSystemNotification))
	Public Event OnScanProgress(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal HouseScan As clsHouseScan)
	''' <summary>
	''' Raised only when the engine runs as VELVONO_NET; see SiteControllersInfoProgress.
	''' </summary>
	Public Event OnSiteControllersInfoProgress(ByVal controllersInfo As DataSet, ByVal housesStatus As Dictionary(Of Integer, clsHouseStatus))

	Public Event OnSystemConfigChange(ByVal SystemConfig As clsSystemConfig)
	Public Event OnHousesFound(ByVal HousesFound As List(Of clsHouseStatus))
	Public Event OnSwitchesChanged(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal Switches As List(Of clsSwitchInfo))
	Public Event OnSendToAllStatus(ByVal HouseNumber As Integer, ByVal Result As eRNBLResult, ByVal ErrMsg As String)
	Public Event OnSystemLockedOK(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal Result As Boolean)
	Public Event OnSystemUnLockedOK(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal Result As Boolean)
	Public Event OnUnitsChanged(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal Units As clsUnits)

	''' <summary>
	''' In TOUCH mode this fires about once a second on a thread-pool thread from the keep-alive
	''' timer, so handlers must marshal to the UI thread themselves.
	''' </summary>
	Public Event OnKeepAlive()


#End Region

	''' <summary>
	''' These delegates are kept in fields so that RunComTest hands CommunicationManager the same
	''' delegate instances on every test.
	''' </summary>
	Private m_actionComtTestConnectionComplete As Action(Of Object) = AddressOf HandleComTestConnectionProccessComplete
	Private m_actionComtTestDisconnectionComplete As Action(Of Object) = AddressOf HandleComTestDisconnectionProccessComplete
	Private m_actionComtTestConnectionShutdown As Action(Of Object) = AddressOf HandleComTestConnectionShutDown
	''' <summary>
	''' Maps request codes to readable names. It is filled in ConstructorInitialization and read
	''' only to label GetTable requests in the log.
	''' </summary>
	Private dicMainScreenCommandRequest As New Dictionary(Of Integer, String)

	''' <summary>
	''' ControllerLayoutChangeCallback reads this property to log the port, baud rate and site
	''' limits.
	''' </summary>
	Public Property GUIConfigSet As GUIConfig
		Get
			Return m_objGUIConfig
		End Get
		Set(value As GUIConfig)
			m_objGUIConfig = value
		End Set
	End Property

	Public ReadOnly Property InterfaceConfig As eInterfaceConfiguration
		Get
			Return m_enumConfiguration
		End Get
	End Property

	''' <summary>
	''' Start RNBL Engine, and initialize the communication process
	''' </summary>
	''' <param name="configuration">Type of configuration</param>
	''' <remarks></remarks>
	Public Sub New(configuration As eInterfaceConfiguration, ByVal GUIConfigSet As GUIConfig, ByVal listHouseSearchNumbers As List(Of Integer))
		' A list-based engine needs at least one house. A TOUCH engine may hold exactly one,
		' because the touch path later reads the first found house and the first controller.
		If listHouseSearchNumbers Is Nothing OrElse listHouseSearchNumbers.Count = 0 Then
			WriteErrorToFile(RNBL_TOKENID, "New", 0, 0, "Received 0 houses to search for.", 0, False)
			Throw New ArgumentException("RNBL Engine initialization error, houses to search for must be more than 0.")
		ElseIf configuration = eInterfaceConfiguration.TOUCH AndAlso listHouseSearchNumbers.Count > 1 Then
			Throw New ArgumentException("It is not possible to initialize the RNBL engine as touch interface with more than one controller")
		End If
		' A list-based search makes ConnectRequestResultCallback run Search with
		' m_listHouseSearchNumbers.
		m_enumSearchMode = SearchMode.ByControllerList
		m_listHouseSearchNumbers = listHouseSearchNumbers

		ConstructorInitialization(configuration, GUIConfigSet)
	End Sub

	''' <summary>
	''' Start RNBL Engine, and initialize the communication process
	''' </summary>
	''' <param name="configuration">Type of configuration</param>
	''' <remarks></remarks>
	Public Sub New(configuration As eInterfaceConfiguration, ByVal GUIConfigSet As GUIConfig, ByVal numberHousesToSearch As Integer)
		' The touch test on the next branch reduces to numberHousesToSearch <> 1, so a TOUCH
		' engine accepts only a count of exactly 1.
		If numberHousesToSearch = 0 Then
			WriteErrorToFile(RNBL_TOKENID, "New", 0, 0, "Received 0 houses to search for.", 0, False)
			Throw New ArgumentException("RNBL Engine initialization error, houses to search for must be more than 0.")
		ElseIf configuration = eInterfaceConfiguration.TOUCH AndAlso (numberHousesToSearch > 1 Or numberHousesToSearch <> 1) Then
			Throw New ArgumentException("It is not possible to initialize the RNBL engine as touch interface with more than one controller")
		End If
		' Range mode makes ConnectRequestResultCallback run SearchRange with
		' m_intHousesSearchRange and m_intMaxHousesInSite.
		m_enumSearchMode = SearchMode.ByHouseRange
		m_intHousesSearchRange = numberHousesToSearch
		ConstructorInitialization(configuration, GUIConfigSet)
	End Sub

	''' <summary>
	''' This is the constructor used for lonchin Velvono.Net which does not need to scan all farm houses.
	''' It is only used in order to initialize several variables and perform internal initial actions.
	''' for connecting nextel per touch or connecting local device we use constructor with 2 variables.
	''' </summary>
	''' <param name="configuration"></param>
	''' <param name="GUIConfigSet"></param>
	''' <remarks></remarks>
	Public Sub New(ByVal configuration As eInterfaceConfiguration, ByVal GUIConfigSet As GUIConfig)
		' Neither a house list nor a search range is set here. m_intHousesSearchRange stays 0
		' until InitializeFarm(Integer) or ReScanFarm(Integer) sets it, and InitializeFarm() fills
		' a default list.
		m_enumSearchMode = SearchMode.ByHouseRange

		' A configured MaxSiteControllers above 0 is used as the site limit, and anything else
		' falls back to 32. For example, MaxSiteControllers = 0 gives m_intMaxHousesInSite = 32.
		If GUIConfigSet.MaxSiteControllers > 0 Then
			m_intMaxHousesInSite = GUIConfigSet.MaxSiteControllers
		Else
			m_intMaxHousesInSite = 32
		End If
		ConstructorInitialization(configuration, GUIConfigSet)
	End Sub
	''' <summary>
	''' Shared tail of all three constructors: it stores the configuration, creates the
	''' existing-house map, builds and wires the site when the settings are usable, starts the
	''' keep-alive timer for TOUCH, and fills the request-name table.
	''' </summary>
	Private Sub ConstructorInitialization(ByVal configuration As eInterfaceConfiguration, ByVal GUIConfigSet As GUIConfig)
		Dim valid As Boolean = True
		Dim strError As String = ""
		m_objGUIConfig = GUIConfigSet
		m_enumConfiguration = configuration

		' Created before any event handler is registered, because OnLoadControllerDoneOK and the
		' rescans use it without a Nothing check.
		m_listExistingHouses = New ConcurrentDictionary(Of Integer, clsScanedHouse)

		If GUIConfigSet Is Nothing Then
			valid = False
		End If

		If GUIConfigSet.COM_PORT Is Nothing Then
			valid = False
			strError = "Port Comm is not Defined"
		End If

		' When the settings are invalid, m_objSite stays Nothing and no site or EventManagerObj
		' handlers are registered, so the GUI gets only the ErrCommPortNotDefined notification and
		' no scan events follow.
		If valid = True Then
			m_objSite = New clsSite(configuration, GUIConfigSet)
			' Hands the site the background rescan loop, so the site decides when
			' backgroundScanThreadFunc runs. This must happen before any rescan can leave
			' controllers on the removed list.
			m_objSite.SetRnblEngineDelegate(AddressOf backgroundScanThreadFunc)
			RegisterForclsSiteEvents()
		Else
			RaiseEventsToGUI(eEvents.OnSystemNotification, 0, 0, Nothing, eNotificationType.NT_Error, eSystemError.ErrCommPortNotDefined, strError)
		End If

		' Only a TOUCH engine sends keep-alive events, whether or not the site was created.
		If m_enumConfiguration = eInterfaceConfiguration.TOUCH Then
			InitKeepAliveTimer()
		End If

		' Dictionary.Add throws on a duplicate key, so this block must run only once per engine;
		' each constructor calls ConstructorInitialization exactly once.
		dicMainScreenCommandRequest.Add(MAIN_SCREEN_REQUEST, "Main Screen")
		dicMainScreenCommandRequest.Add(FAST_MAIN_SCREEN_REQUEST, "Fast Main Screen")
		dicMainScreenCommandRequest.Add(COMPARISON_REQUEST, "Comparison")
		dicMainScreenCommandRequest.Add(TABLE_MENU_REQUEST, "Table")
	End Sub

	''' <summary>
	''' The timer interval is 1000 ms with AutoReset on, so Elapsed repeats every second on a
	''' thread-pool thread until the engine stops it. SendKeepAliveSignal takes no parameters and is
	''' bound through VB relaxed delegate conversion.
	''' </summary>
	Private Sub InitKeepAliveTimer()
		'-------------------------------------------------
		m_objKeepAliveTimer = New System.Timers.Timer(1000)

		AddHandler m_objKeepAliveTimer.Elapsed, AddressOf SendKeepAliveSignal

		m_objKeepAliveTimer.AutoReset = True
		m_objKeepAliveTimer.Enabled = True
		'-------------------------------------------------
	End Sub

	Private Sub RegisterForclsSiteEvents()
		' Site events carry per-house data (alarms, overview, menus, switches, units, locks) and
		' are forwarded to the GUI mostly unchanged through RaiseEventsToGUI.
		AddHandler m_objSite.ShowNotification, AddressOf ShowNotificationEventHandler
		AddHandler m_objSite.AlarmsChanged, AddressOf AlarmsChangedEventHandler
		AddHandler m_objSite.OverviewStatusUpdated, AddressOf RaiseControllerOverviewStatusChanged
		AddHandler m_objSite.TempReminderMessage, AddressOf TempReminderEventHandler
		AddHandler m_objSite.WarningMessage, AddressOf WarningEventHandler
		AddHandler m_objSite.SendToAllStatus, AddressOf SendToAllStatusEventHandler
		AddHandler m_objSite.MenuUpdated, AddressOf RaiseControllerMenuChanged
		AddHandler m_objSite.TableEditModeEnded, AddressOf TableEditModeEndedEventHandler
		AddHandler m_objSite.SwitchesChanged, AddressOf SwitchesChangedEventHandler
		AddHandler m_objSite.UnitsChanged, AddressOf UnitsChangedEventHandler
		AddHandler m_objSite.SystemLockedOK, AddressOf SystemLockedOKEventHandler
		AddHandler m_objSite.SystemUnLockedOK, AddressOf SystemUnLockedOKEventHandler

		' EventManagerObj events drive the scan: ping results fill m_listFoundHouses, load results
		' fill m_listExistingHouses, and LoadControllersProcessDone moves the engine on to the
		' layout requests and readiness.
		AddHandler EventManagerObj.PingOK, AddressOf OnPingOK
		AddHandler EventManagerObj.PingFailed, AddressOf OnPingFailed
		AddHandler EventManagerObj.PingToAllControllersFinished, AddressOf OnPingFinished
		AddHandler EventManagerObj.LoadControllerStart, AddressOf OnLoadControllerStart
		AddHandler EventManagerObj.LoadControllerDoneOK, AddressOf OnLoadControllerDoneOK
		AddHandler EventManagerObj.LoadControllerFailed, AddressOf OnLoadControllerFailed
		AddHandler EventManagerObj.LoadControllersProcessDone, AddressOf OnLoadControllersProcessDone
		AddHandler EventManagerObj.ErrExcutingRequest, AddressOf OnErrorExecutingRequest
		AddHandler EventManagerObj.BeforeSearchRange, AddressOf OnBeforeSearchRange
		AddHandler EventManagerObj.BeforeLoadingControllerLayout, AddressOf OnBeforeLoadingControllerLayout
		AddHandler EventManagerObj.AfterCachingTable, AddressOf OnAfterCachingTable
		AddHandler EventManagerObj.ScanProgress, AddressOf ScanProgress
		AddHandler EventManagerObj.LoadProgress, AddressOf LoadProgress
		AddHandler EventManagerObj.ColdStartNotification, AddressOf ColdStartNotification
		AddHandler EventManagerObj.DisconnectionCompleteNotification, AddressOf DisconnectionCompleteNotification
		AddHandler EventManagerObj.SiteControllersInfoProgress, AddressOf SiteControllersInfoProgress


	End Sub

#Region "Initialize Farm"

	''' <summary>
	''' previous definition of initialize touch!
	''' </summary>
	''' <remarks></remarks>
	Public Sub InitializeTouch()
		' Unlike InitializeFarm, this keeps the house list or range from the constructor without
		' adding defaults. The Connecting state is raised only when ConnectToLocalDevice returns
		' True, and the search itself starts later in ConnectRequestResultCallback.
		Try
			m_listFoundHouses = New ConcurrentDictionary(Of Integer, clsHouseStatus)
			m_boolStartSearchProcess = True

			WriteLoggerFile("clsRNBLEngine", "InitializeTouch", 0, 0, "Initalizing touch...")
			If m_objSite.ConnectToLocalDevice(AddressOf ConnectRequestResultCallback) = True Then
				RaiseEventsToGUI(eEvents.OnSystemStateChanged, eSystemStates.Connecting)
			End If

		Catch ex As Exception
			RaiseEventsToGUI(eEvents.OnSystemNotification, 0, 0, Nothing, eNotificationType.NT_Error, eSystemError.ErrFaildToCreateCommunicationLayer, "Unable to create the communication layer.")

		End Try

	End Sub


	''' <summary>
	''' Reentratntly resacanfarm
	''' </summary>
	''' <remarks></remarks>
	Public Sub ReScanFarm()
		Try

			WriteLoggerFile("clsRNBLEngine", "ReScanFarm", 0, 0, $"ReScaning farm, searching for {m_listHouseSearchNumbers.Count} controllers...")

		Catch ex As Exception
		End Try

	End Sub

	Public Sub SaveFarmHouses(ByVal houseNumbers As List(Of Integer))

		' Keeps on the site's removed-controller list only the houses the caller still wants. For
		' example, removed {3,5,7} with houseNumbers {5} drops 3 and 7 and leaves {5}, so the
		' background loop retries only house 5.
		WriteLoggerFile("clsRNBLEngine", "SaveFarmHouses", 0, 0, $"houseNumbers:{String.Join(",", houseNumbers.ToList)})")

		WriteLoggerFile("clsRNBLEngine", "SaveFarmHouses", 0, 0, $"m_listRemovedControllers before: {String.Join(",", m_objSite.m_listRemovedControllers.ToList)}")

		' Removals are collected first and applied afterwards, because removing from a List(Of T)
		' inside its own ForEach throws InvalidOperationException.
		Dim housesDeleted As New List(Of Integer)
		m_objSite?.m_listRemovedControllers?.ForEach(Sub(e)
														 If houseNumbers.Contains(e) = False Then
															 housesDeleted.Add(e)
														 End If
													 End Sub)

		If housesDeleted.Count > 0 Then
			WriteLoggerFile("clsRNBLEngine", "SaveFarmHouses", 0, 0, $"HousesDeletedToRemove:{String.Join(",", housesDeleted.ToList)})")
			For Each houseNumber In housesDeleted
				m_objSite.m_listRemovedControllers.Remove(houseNumber)
			Next
			WriteLoggerFile("clsRNBLEngine", "SaveFarmHouses", 0, 0, $"m_listRemovedControllers after: {String.Join(",", m_objSite.m_listRemovedControllers.ToList)}")
		Else
			WriteLoggerFile("clsRNBLEngine", "SaveFarmHouses", 0, 0, $"did not remove any")
		End If

	End Sub

	''' <summary>
	''' Background loop: it sleeps one interval, refreshes the removed-controller list through the
	''' site, and while that list is not empty and the engine is idle, runs a partial rescan with
	''' GUI state notifications filtered. The loop leaves once the list is empty after a pass, and
	''' Thread.Sleep blocks the calling thread the whole time.
	''' </summary>
	Public Sub backgroundScanThreadFunc()
		Dim TimeBetweenBack_DisconnectedcRuns As Integer = 0
		If m_objSite Is Nothing Then
			WriteLoggerFile("clsRNBLEngine", "backgroundScanThreadFunc", 0, 0, "m_objSite is nothing, exiting @@@" & vbCrLf & New StackTrace().ToString)
			Exit Sub
		End If
		If m_objSite.m_listRemovedControllers Is Nothing Then
			WriteLoggerFile("clsRNBLEngine", "backgroundScanThreadFunc", 0, 0, "m_objSite.m_listRemovedControllers is nothing, exiting @@@" & vbCrLf & New StackTrace().ToString)
			Exit Sub
		End If
		' Reads BackgroundScanIntervalms from the app settings. TryParse returns 0 in its out
		' value on failure, so a missing or non-numeric setting gives 120000 ms (two minutes), and
		' any parsed number is used as it stands. For example, "30000" gives a 30-second wait.
		If Int32.TryParse(ConfigurationManager.AppSettings("BackgroundScanIntervalms"), TimeBetweenBack_DisconnectedcRuns) = False AndAlso TimeBetweenBack_DisconnectedcRuns = 0 Then
			TimeBetweenBack_DisconnectedcRuns = 120000
		End If
		Try
			Do
				Try
					WriteLoggerFile("clsRNBLEngine", "backgroundScanThreadFunc", 0, 0, "entering wait before automatic rescan...")
					' The sleep comes first, so the first automatic rescan starts at least one
					' full interval after the loop begins.
					Thread.Sleep(TimeBetweenBack_DisconnectedcRuns)
					' Called before the count check so the decision below uses the site's
					' refreshed list.
					m_objSite.RemoveExistingControllersFromRemovedList()
					If m_objSite.m_listRemovedControllers.Count > 0 Then
						' Rescans only when the last recorded state is one of these four idle
						' states. In any other state (Connecting, Loading, HouseNotFound and so
						' on) this pass is skipped and the loop tries again after the next
						' interval.
						If m_SystemState = eSystemStates.Ready _
								Or m_SystemState = eSystemStates.ReadyEmptySite _
								Or m_SystemState = eSystemStates.BackgroundReady _
								Or m_SystemState = eSystemStates.ScanTimeout Then
							WriteLoggerFile("clsRNBLEngine", "backgroundScanThreadFunc", 0, 0, $"before call to ReScanFarm (m_SystemState:{m_SystemState.ToString}) (houselist:{String.Join(",", m_objSite.m_listRemovedControllers.ToList)})")
							' The stopwatch is started in RaiseEventsToGUI when a background scan
							' ends. If less than one interval has passed since then, the loop
							' sleeps the rest. For example, with an interval of 120000 and 45000
							' elapsed, it sleeps 75000 more.
							If m_stopwatchBackgroundScanFinished.IsRunning Then
								m_stopwatchBackgroundScanFinished.Stop()
								If m_stopwatchBackgroundScanFinished.ElapsedMilliseconds > 0 And m_stopwatchBackgroundScanFinished.ElapsedMilliseconds < TimeBetweenBack_DisconnectedcRuns Then
									WriteLoggerFile("clsRNBLEngine", "backgroundScanThreadFunc", 0, 0, $"m_stopwatchBackgroundScanFinished.ElapsedMilliseconds :{m_stopwatchBackgroundScanFinished.ElapsedMilliseconds}, sleeping additional BackgroundScanIntervalms-x={TimeBetweenBack_DisconnectedcRuns - m_stopwatchBackgroundScanFinished.ElapsedMilliseconds}")
									Threading.Thread.Sleep(CInt(TimeBetweenBack_DisconnectedcRuns - m_stopwatchBackgroundScanFinished.ElapsedMilliseconds))
									' Only this branch resets the stopwatch. On the other branch
									' it is stopped without a reset, so its elapsed time carries
									' into the next Start.
									m_stopwatchBackgroundScanFinished.Reset()
									WriteLoggerFile("clsRNBLEngine", "backgroundScanThreadFunc", 0, 0, $"finish additional sleep, now really before call to ReScanFarm (m_SystemState:{m_SystemState.ToString}) (houselist:{String.Join(",", m_objSite.m_listRemovedControllers.ToList)})")
								Else
									WriteLoggerFile("clsRNBLEngine", "backgroundScanThreadFunc", 0, 0, $"m_stopwatchBackgroundScanFinished.ElapsedMilliseconds !> 0 or <120s ")
								End If
							Else
								WriteLoggerFile("clsRNBLEngine", "backgroundScanThreadFunc", 0, 0, $"m_stopwatchBackgroundScanFinished.IsRunning = FALSE")
							End If

							' The flag is set before BackgroundConnecting is raised, so
							' RaiseEventsToGUI already filters this rescan: BackgroundConnecting
							' and the later non-Connecting states still reach the GUI, Connecting
							' is dropped, and the final idle state arrives as BackgroundReady.
							m_bDisableSystemStateChangeGuiNotifications = True
							RaiseEventsToGUI(eEvents.OnSystemStateChanged, eSystemStates.BackgroundConnecting)
							Dim sw As New Stopwatch
							sw.Start()
							' Passes a snapshot (ToList) of the removed list and requests a
							' partial rescan, so houses already loaded stay in
							' m_listExistingHouses and m_listFoundHouses.
							ReScanFarm(m_objSite.m_listRemovedControllers.ToList, False)
							sw.Stop()
							WriteLoggerFile("clsRNBLEngine", "backgroundScanThreadFunc", 0, 0, $"after call to ReScanFarm, took: {sw.Elapsed.ToString}...")

						Else
							WriteLoggerFile("clsRNBLEngine", "backgroundScanThreadFunc", 0, 0, $"m_boolisMainScreenProcessRunning=False not rescaning (m_SystemState:{m_SystemState.ToString}) (houselist:{String.Join(",", m_objSite.m_listRemovedControllers.ToList)})")
						End If
					End If
				Catch ex As Exception
					' An error in one pass is logged and the loop goes on to the next pass; only
					' an error outside the loop body ends the thread early.
					WriteErrorToFile("clsRNBLEngine", "backgroundScanThreadFunc_1", 0, 0, ex.ToString, 0, False)
				End Try
			Loop While m_objSite.m_listRemovedControllers.Count > 0
		Catch ex As Exception
			WriteErrorToFile("clsRNBLEngine", "backgroundScanThreadFunc_2", 0, 0, ex.ToString, 0, False)
		End Try
		WriteLoggerFile("clsRNBLEngine", "backgroundScanThreadFunc", 0, 0, $"exiting backgroundScanThreadFunc method as m_objSite.m_listRemovedControllers.Count={m_objSite?.m_listRemovedControllers?.Count}")

	End Sub

	''' <summary>
	''' **members of RNBL engine may be changed in code if any piece of old delick called this method
	''' </summary>
	''' <param name="HouseNumbersToScan"></param>
	''' <param name="isFullRescan"></param>
	''' <remarks></remarks>
	Public Sub ReScanFarm(ByVal HouseNumbersToScan As List(Of Integer), Optional ByVal isFullRescan As Boolean = True)
		' Order matters here: main-screen polling is stopped and its tasks cancelled before the
		' site data is cleared, and the new house list and found-house map are in place before
		' connecting, because ConnectRequestResultCallback and the ping handlers use them.
		Try
			' Clearing this flag lets the next GetTable with MenuID 0 or 2 start the main-screen
			' manager again after the rescan.
			m_boolisMainScreenProcessRunning = False
			m_objSite.CancelMainScreenTasks()
			m_isFullRescan = isFullRescan
			m_objSite.ClearDataBeforeReScanFarm(isFullRescan)
			m_objSite.SetHouseNumbersToScan(HouseNumbersToScan)
			If isFullRescan Then
				m_listExistingHouses.Clear()
			End If
			' The new list drives the next search only in ByControllerList mode. In range mode
			' SearchRange still uses m_intHousesSearchRange.
			m_listHouseSearchNumbers = HouseNumbersToScan

			WriteLoggerFile("clsRNBLEngine", "ReScanFarm", 0, 0, $"ReScananing farm, searching for {HouseNumbersToScan} controllers...")

			' A partial rescan keeps the houses found earlier, so the count checked in
			' OnLoadControllersProcessDone still includes them; a full rescan starts from an empty
			' map.
			If isFullRescan Then
				m_listFoundHouses = New ConcurrentDictionary(Of Integer, clsHouseStatus)
			Else
				If m_listFoundHouses Is Nothing Then
					m_listFoundHouses = New ConcurrentDictionary(Of Integer, clsHouseStatus)
				End If
			End If
			m_boolStartSearchProcess = True
			If m_objSite.ConnectToLocalDevice(AddressOf ConnectRequestResultCallback) = True Then
				RaiseEventsToGUI(eEvents.OnSystemStateChanged, eSystemStates.Connecting)
			End If

		Catch ex As Exception
			WriteErrorToFile("clsRNBLEngine", "ReScanFarm", 0, 0, ex.ToString, 0, False)
			RaiseEventsToGUI(eEvents.OnSystemNotification, 0, 0, Nothing, eNotificationType.NT_Error, eSystemError.ErrFaildToCreateCommunicationLayer, "Unable to create the communication layer.")
		End Try
	End Sub


	''' <summary>
	''' Always a full rescan by house count: both house maps start empty and the site data is
	''' cleared with True. m_isFullRescan keeps whatever value the last list-based rescan gave it,
	''' and OnLoadControllerDoneOK reads that value.
	''' </summary>
	Public Sub ReScanFarm(ByVal NumberOfHouses As Integer)
		Try
			m_boolisMainScreenProcessRunning = False
			m_objSite.CancelMainScreenTasks()
			m_objSite.ClearDataBeforeReScanFarm(True)
			m_listExistingHouses.Clear()
			m_intHousesSearchRange = NumberOfHouses

			WriteLoggerFile("clsRNBLEngine", "ReScanFarm", 0, 0, $"ReScananing farm, searching for {NumberOfHouses} controllers...")

			m_listFoundHouses = New ConcurrentDictionary(Of Integer, clsHouseStatus)
			m_boolStartSearchProcess = True
			If m_objSite.ConnectToLocalDevice(AddressOf ConnectRequestResultCallback) = True Then
				RaiseEventsToGUI(eEvents.OnSystemStateChanged, eSystemStates.Connecting)
			End If

		Catch ex As Exception
			WriteErrorToFile("clsRNBLEngine", "ReScanFarm", 0, 0, ex.ToString, 0, False)
			RaiseEventsToGUI(eEvents.OnSystemNotification, 0, 0, Nothing, eNotificationType.NT_Error, eSystemError.ErrFaildToCreateCommunicationLayer, "Unable to create the communication layer.")
		End Try
	End Sub


	Public Sub InitializeFarm()
		Try
			' With no house list, the engine searches a default of 32 house numbers, 0 through 31,
			' and sets the range to match, so either search mode has something to work with.
			If m_listHouseSearchNumbers Is Nothing OrElse m_listHouseSearchNumbers.Count = 0 Then
				m_intHousesSearchRange = 32
				m_listHouseSearchNumbers = New List(Of Integer)
				For i As Integer = 0 To 31
					m_listHouseSearchNumbers.Add(i)
				Next
			End If

			WriteLoggerFile("clsRNBLEngine", "InitializeFarm", 0, 0, $"Initalizing farm, searching for {m_listHouseSearchNumbers.Count} controllers...")

			' A fresh found-house map keeps ping results from an earlier run out of this scan's
			' count. m_listExistingHouses is not cleared here.
			m_listFoundHouses = New ConcurrentDictionary(Of Integer, clsHouseStatus)
			m_boolStartSearchProcess = True
			If m_objSite.ConnectToLocalDevice(AddressOf ConnectRequestResultCallback) = True Then
				RaiseEventsToGUI(eEvents.OnSystemStateChanged, eSystemStates.Connecting)
			End If

		Catch ex As Exception
			WriteErrorToFile("clsRNBLEngine", "InitializeFarm", 0, 0, ex.ToString, 0, False)
			RaiseEventsToGUI(eEvents.OnSystemNotification, 0, 0, Nothing, eNotificationType.NT_Error, eSystemError.ErrFaildToCreateCommunicationLayer, "Unable to create the communication layer.")

		End Try

	End Sub


	Public Sub InitializeFarm(ByVal HouseNumbersToScan As List(Of Integer))
		Try
			' Follows the same steps as InitializeFarm(): a default list of houses 0 to 31 only
			' when none exists, a fresh found-house map, then the connect.
			If m_listHouseSearchNumbers Is Nothing OrElse m_listHouseSearchNumbers.Count = 0 Then
				m_intHousesSearchRange = 32
				m_listHouseSearchNumbers = New List(Of Integer)
				For i As Integer = 0 To 31
					m_listHouseSearchNumbers.Add(i)
				Next
			End If

			WriteLoggerFile("clsRNBLEngine", "InitializeFarm", 0, 0, $"Initalizing farm, searching for {m_listHouseSearchNumbers.Count} controllers...")

			m_listFoundHouses = New ConcurrentDictionary(Of Integer, clsHouseStatus)
			m_boolStartSearchProcess = True
			If m_objSite.ConnectToLocalDevice(AddressOf ConnectRequestResultCallback) = True Then
				RaiseEventsToGUI(eEvents.OnSystemStateChanged, eSystemStates.Connecting)
			End If

		Catch ex As Exception
			WriteErrorToFile("clsRNBLEngine", "InitializeFarm", 0, 0, ex.ToString, 0, False)
			RaiseEventsToGUI(eEvents.OnSystemNotification, 0, 0, Nothing, eNotificationType.NT_Error, eSystemError.ErrFaildToCreateCommunicationLayer, "Unable to create the communication layer.")

		End Try

	End Sub
	Public Sub InitializeFarm(ByVal NumberOfHouses As Integer)
		Try
			' Only the range changes, so in ByControllerList mode the existing list still drives
			' the search.
			m_intHousesSearchRange = NumberOfHouses

			WriteLoggerFile("clsRNBLEngine", "InitializeFarm", 0, 0, $"Initalizing farm, searching for {NumberOfHouses} controllers...")

			m_listFoundHouses = New ConcurrentDictionary(Of Integer, clsHouseStatus)
			m_boolStartSearchProcess = True
			If m_objSite.ConnectToLocalDevice(AddressOf ConnectRequestResultCallback) = True Then
				RaiseEventsToGUI(eEvents.OnSystemStateChanged, eSystemStates.Connecting)
			End If

		Catch ex As Exception
			WriteErrorToFile("clsRNBLEngine", "InitializeFarm", 0, 0, ex.ToString, 0, False)
			RaiseEventsToGUI(eEvents.OnSystemNotification, 0, 0, Nothing, eNotificationType.NT_Error, eSystemError.ErrFaildToCreateCommunicationLayer, "Unable to create the communication layer.")
		End Try
	End Sub

#End Region
#Region "Shutdown"

	Public Function Shutdown() As Boolean
		Try
			' Errors are logged and swallowed, so the result is True whatever the site reports.
			m_objSite.HandleApplicationEndRequest()
		Catch ex As Exception
			WriteErrorToFile("clsRNBLEngine", "Shutdown", 0, 0, ex.ToString, 0, False)

		End Try
		Return True
	End Function


#End Region
#Region "AbortController"

	Public Function AbortControllersSearch() As Boolean
		Try
			' Returns False only when setting the flag throws, for example when m_objSite is
			' Nothing.
			m_objSite.SearchProcessAborted = True
			Return True
		Catch ex As Exception
			WriteErrorToFile(RNBL_TOKENID, "AbortControllersSearch", 0, 0, ex.ToString, 0, False)
			Return False
		End Try
	End Function


#End Region
#Region "GetSupportedLanguages"

	''' <summary>
	''' Builds a name-to-value map from the Lang enum, leaving out the member with value 0 and
	''' Basque. Enum.GetNames lists every name, so two names that share a value both appear.
	''' </summary>
	Public Function GetSupportedLanguages() As Dictionary(Of String, Integer)
		Dim dicLanguages As New Dictionary(Of String, Integer)
		For Each strLanguage As String In [Enum].GetNames(GetType(Lang))
			Dim language As Lang = [Enum].Parse(GetType(Lang), strLanguage)
			Select Case language
				Case Is = CType(0, Lang)
					Continue For
				Case Is = Lang.Basque
					Continue For
			End Select
			dicLanguages.Add(strLanguage, language)
		Next
		Return dicLanguages

	End Function

#End Region
#Region "SendEventConfirmation"

	Public Sub SendEventConfirmation(ByVal Arguments As EventConfirmaationCallArguments)
	End Sub
#End Region
#Region "GetAvaliableComPorts"

	Public Shared Function GetAvaliableComPorts() As List(Of String)
		' A shared helper that needs no engine instance: it configures a device scanner, queries
		' the system ports and returns them sorted, or Nothing when the scanner produced no list.
		Dim objDeviceScanner As New clsDeviceScanner(False, False, "MQM_POTS_WITH_OPEN_FILE_AND_AT_CMD", _
													 "PQM_PNP_WITH_OPEN_FILE", 500)
		LoadPortAndModemList(objDeviceScanner)
		If objDeviceScanner.PortsList Is Nothing Then
			Return Nothing
		End If
		Dim i_comPortList As List(Of String) = objDeviceScanner.PortsList.ToList()
		' The sort compares strings, so "COM10" comes before "COM2".
		i_comPortList.Sort()
		Return i_comPortList
	End Function

	''' <summary>
	''' Baud rates are returned as strings in ascending numeric order, for filling a picker
	''' directly.
	''' </summary>
	Public Shared Function GetAvailableBaudRates() As List(Of String)
		Return New List(Of String) From {"1200", "2400", "4800", "9600", "19200",
			 "38400", "56000", "57600", "115200"}
	End Function

	Private Shared Sub LoadPortAndModemList(ByVal DeviceScanner As clsDeviceScanner)
		' Scanner failures are logged and swallowed here, so GetAvaliableComPorts then sees a
		' PortsList of Nothing or a partial one.
		Try
			DeviceScanner.CurrentModemQueryMethod = "PQM_PNP"
			DeviceScanner.TransportConnectionStatus = True
			DeviceScanner.TransportPortIsOpen = True
			DeviceScanner.SelectedConnectionType = Utilities.TransportDevices.NETWORK_STATION
			DeviceScanner.QuerySystemPortsAndModem(2, "", False)
		Catch ex As Exception
			WriteErrorToFile("frmNetworkSetup", "LoadPortAndModemList", 0, 0, ex.ToString)
		End Try
	End Sub

#End Region
#Region "Search"

	Public Sub Search(ByVal Arguments As SearchCallArguments)
		' Builds a Search request whose target houses are the list being searched. No callback is
		' attached, and any error while building or queueing is swallowed without logging.
		SyncLock m_objRequestDetails
		ResetRequest()
		m_objRequestDetails.SetDetails(Arguments.RequestID, Arguments.TokenID, eRequestTypes.RT_GET, eRequestKind.Search, _
									   ePriority.Regular, ePersonality.European, Lang.English, Arguments.HousesNumberToFind)
		Try
			CreateRequest()
			m_objSite.AddNewRequest(m_objRequest)
		Catch ex As Exception

		End Try
		End SyncLock


	End Sub

	Public Sub SearchRange(ByVal Arguments As SearchRangeCallArguments)
		SyncLock m_objRequestDetails
		ResetRequest()
		' Search targets are passed as Nothing, so SetDetails targets house 1.
		' MaxNumberOfHousesOnSite fills the menu-ID slot and HousesNumbersToSearch the value slot,
		' so CreateRequest puts them in RequestedMenuID/RequestedControllerCommandsID and Value of
		' one property for house 1.
		m_objRequestDetails.SetDetails(Arguments.RequestID, Arguments.TokenID, eRequestTypes.RT_GET, eRequestKind.SearchRange, _
									   ePriority.Regular, ePersonality.European, Lang.English, Nothing, Arguments.MaxNumberOfHousesOnSite, _Value:=Arguments.HousesNumbersToSearch)
		Try
			CreateRequest()
			m_objSite.AddNewRequest(m_objRequest)
		Catch ex As Exception
			WriteErrorToFile("clsRNBLEngine", "SearchRange", 0, 0, ex.ToString, 0, False)
		End Try
		End SyncLock
	End Sub

#End Region
#Region "PingController"

	Public Function PingController(Optional ByVal TargetHouseNumber As Integer = 1) As Integer

		' The default target is house 1, and the result is whatever the site's ping returns.
		Return m_objSite.PingController(TargetHouseNumber)

	End Function


#End Region
#Region "Confirm Switches Changes"
	Public Sub ConfirmSwitchChanges(ByVal HouseNumber As Integer)
		WriteLoggerFile(RNBL_TOKENID, "ConfirmSwitchChanges", 0, 0, "SWITCH CHANGE Btn IS CLICKED " & HouseNumber, 0, True, False, "", False, True)
		m_objSite.ConfirmSwitches(HouseNumber)
	End Sub
#End Region

	Public Sub BoomButtonClick(ByVal HouseNumber As Integer)
		' A one-shot forward to the site, unlike GetTableForEmbedded, which toggles a repeating
		' request loop.
		m_objSite.BoomButtonClick(HouseNumber)
	End Sub


#Region "Confirm Temp Reminder"
	Public Sub ConfirmTempReminder(ByVal HouseNumber As Integer)
		WriteLoggerFile(RNBL_TOKENID, "ConfirmTempReminder", 0, 0, "TEMP REMINDER Btn CLICKED " & HouseNumber, 0, True, False, "", False, True)
		m_objSite.ConfirmTempReminder(HouseNumber)
	End Sub
#End Region
#Region "Confirm Warning"
	Public Sub ConfirmWarning(ByVal HouseNumber As Integer)
		WriteLoggerFile(RNBL_TOKENID, "ConfirmWarning", 0, 0, "WARNING Btn CLICKED " & HouseNumber, 0, True, False, "", False, True)
		m_objSite.ConfirmWarning(HouseNumber)
	End Sub
#End Region
#Region "Controller Login"
	Public Sub LogIn(ByVal houseNumber As Integer, ByVal userName As String, ByVal password As String)
		m_objSite.LogIn(houseNumber, userName, password)
	End Sub
#End Region
#Region "Get Controller Layout"

	Public Sub GetControllerLayout(ByVal Arguments As GetControllerMenuLayoutCallArguments)

		' The description is written only to the request log. ResponseCallback is formatted with
		' its ToString, so it shows the delegate type, not the target method.
		Dim requestDescription As String = String.Format("Data: RequestID = {0} | TokenID = {1} | TargetHouse = {2} | TargetRoom = {3} | ResponseCallBack = {4}",
															Arguments.RequestID,
															Arguments.TokenID,
															Arguments.HouseNumber,
															Arguments.TargetRoomNumber,
															Arguments.ResponseCallback)
		WriteLoggerFile("clsRNBLEngine", "GetControllerLayout", 0, 0, $"{System.DateTime.Now.ToString("HH:mm:ss.fff")} - Recieved GetControllerLayout request with the following params: {requestDescription}", 0, config_set.DebugSet.LogRequestResponse, True, "RequestLog", True, True)
		' The timing around the lock covers only building and queueing the request; the layout
		' itself arrives later through ResponseCallback.
		Dim startTime As DateTime = System.DateTime.Now
		SyncLock m_objRequestDetails
		ResetRequest()
		' High priority with a single target house. The house number is also passed in the menu-ID
		' slot, so RequestedMenuID of the property carries the house number.
		m_objRequestDetails.SetDetails(Arguments.RequestID, Arguments.TokenID, eRequestTypes.RT_GET, eRequestKind.ControllerMenuLayout, _
									   ePriority.High, ePersonality.Israeli, Arguments.ClientLanguageIndex, New List(Of Integer)(New Integer() {Arguments.HouseNumber}), Arguments.HouseNumber, _RequestRoomNumber:=Arguments.TargetRoomNumber)
		Try
			CreateRequest(Arguments.ResponseCallback)
			m_objSite.AddNewRequest(m_objRequest)
		Catch ex As Exception
			WriteErrorToFile("clsRNBLEngine", "GetControllerLayout", 0, 0, $"Failed creating a new request and adding to queue. Exception: {ex}")
		End Try
		End SyncLock
		Dim finishTime As DateTime = System.DateTime.Now
		WriteSystemLoadingActionToPerformanceLog("ControllerLayout", startTime, finishTime)
	End Sub

	Public Sub GetControllersLayouts(ByVal Arguments As GetControllersMenuLayoutCallArguments)
		SyncLock m_objRequestDetails
		ResetRequest()
		' One request holds every target house; CreateRequest gives each house its own
		' RequestProperties with the same room and the default menu ID -1.
		m_objRequestDetails.SetDetails(Arguments.RequestID, Arguments.TokenID, eRequestTypes.RT_GET, eRequestKind.ControllersMenuLayout, _
									   ePriority.High, ePersonality.Israeli, Arguments.ClientLanguageIndex, Arguments.TargetHousesNumber, _RequestRoomNumber:=Arguments.TargetRoomNumber)
		Try
			CreateRequest(Arguments.ResponseCallback)
			m_objSite.AddNewRequest(m_objRequest)
		Catch ex As Exception
			WriteErrorToFile("clsRNBLEngine", "GetControllersLayouts", 0, 0, $"Failed creating a new request and adding to queue. Exception: {ex}")
		End Try
		End SyncLock
	End Sub

#End Region
#Region "Get Table ByMenuID"

	Public Sub GetTable(ByVal Arguments As GetTableCallArguments)
		Dim menuId As Integer = Arguments.MenuID
		' The clamped ID only picks the log label: any MenuID above 2 is labelled "Table". For
		' example, MenuID 7 logs as "Table" while the request still carries 7.
		If Arguments.MenuID > 2 Then
			menuId = 3
		End If
		Dim requestDescription As String = String.Format("Data: RequestID = {0} | TokenID = {1} | MenuID = {2} | Request Type = {3} | TargetHouse = {4} | TargetRoom = {5} | ResponseCallBack = {6}",
														 Arguments.RequestID,
														 Arguments.TokenID,
														 Arguments.MenuID,
														 dicMainScreenCommandRequest(menuId),
														 Arguments.TargetHouseNumber,
														 Arguments.TargetRoomNumber,
														 Arguments.ResponseCallBack)
		WriteLoggerFile("clsRNBLEngine", "GetTable", 0, 0, $"Received GetTable request with the following params: {requestDescription}", 0, config_set.DebugSet.LogRequestResponse)

		' The request is built in shared fields: a host's threads (a page, the dashboard's sync) ask one at a time.
		SyncLock m_objRequestDetails
		ResetRequest()
		Dim aryTargetHouses As List(Of Integer) = (New Integer() {Arguments.TargetHouseNumber}).ToList()
		' The kind is the only difference: TableIgnoreCache or Table, with the same target house,
		' room and menu ID.
		If Arguments.IsIgnoreCache = True Then
			m_objRequestDetails.SetDetails(Arguments.RequestID, Arguments.TokenID, eRequestTypes.RT_GET, eRequestKind.TableIgnoreCache, _
										   ePriority.Regular, ePersonality.Israeli, Arguments.ClientLanguageIndex, _
										   New List(Of Integer)(aryTargetHouses), Arguments.MenuID, _RequestRoomNumber:=Arguments.TargetRoomNumber)
		Else
			m_objRequestDetails.SetDetails(Arguments.RequestID, Arguments.TokenID, eRequestTypes.RT_GET, eRequestKind.Table, _
										   ePriority.Regular, ePersonality.Israeli, Arguments.ClientLanguageIndex, _
										   New List(Of Integer)(aryTargetHouses), Arguments.MenuID, _RequestRoomNumber:=Arguments.TargetRoomNumber)
		End If

		' Runs outside the Try, so an error while building the request reaches the caller, while
		' errors from the routing below are only logged.
		CreateRequest(Arguments.ResponseCallBack)
		Try
			'----------------------------------------------------------------------------------------------------------------------------------
			' Check MenuID
			'----------------------------------------------------------------------------------------------------------------------------------
			If Arguments.MenuID = 0 Then
				m_objSite.GetMainScreen(m_objRequest, Arguments.TargetHouseNumber)
				StartMainScreenReadProcess()
			ElseIf Arguments.MenuID = 1 Then
				m_objSite.GetFastMainScreen(m_objRequest, Arguments.TargetHouseNumber)
			ElseIf Arguments.MenuID = 2 Then
				m_objSite.GetComparisonScreen(m_objRequest, Arguments.TargetHouseNumber)
				StartMainScreenReadProcess()
			Else
				m_objSite.AddNewRequest(m_objRequest)
			End If
			'----------------------------------------------------------------------------------------------------------------------------------

		Catch ex As Exception
			WriteErrorToFile("clsRNBLEngine", "GetTable", 0, 0, ex.ToString, 0, False)
		End Try
		End SyncLock

	End Sub

	Public Sub GetTableForEmbedded(ByVal Arguments As GetTableCallArguments)
		' Each call toggles a polling loop. The first call starts a task that queues a Table
		' request for the target every 3 seconds, and the next call cancels it.
		If IsBoomRunning = False Then
			m_objBoomButtonCancelToken = New CancellationTokenSource()
			token = m_objBoomButtonCancelToken.Token
			Task.Factory.StartNew(Sub()
									  Try
										  IsBoomRunning = Not IsBoomRunning
										  Do
											  WriteLoggerFile(RNBL_TOKENID, "GetMainScreenForEmbedded", 0, 0, "Is Boom Running " & IsBoomRunning, 0, True, False, "", False, True)
											  SyncLock m_objRequestDetails
											  ResetRequest()
											  Dim _aryTargetHouses As List(Of Integer) = (New Integer() {Arguments.TargetHouseNumber}).ToList()

											  m_objRequestDetails.SetDetails(Arguments.RequestID, Arguments.TokenID, eRequestTypes.RT_GET, eRequestKind.Table, _
																	   ePriority.Regular, ePersonality.Israeli, Arguments.ClientLanguageIndex, _
																	   New List(Of Integer)(_aryTargetHouses), Arguments.MenuID, _RequestRoomNumber:=Arguments.TargetRoomNumber)

											  Try
												  CreateRequest(Arguments.ResponseCallBack)
												  m_objSite.AddNewRequest(m_objRequest)
											  Catch ex As Exception

											  End Try
											  End SyncLock
											  ' Cancellation is checked after each request is
											  ' queued, so one more request can go out after
											  ' Cancel. The thrown OperationCanceledException is
											  ' caught below and ends the loop.
											  token.ThrowIfCancellationRequested()
											  Thread.Sleep(3000)
										  Loop
									  Catch ex As Exception
									  End Try
								  End Sub, token)
		Else
			If m_objBoomButtonCancelToken IsNot Nothing Then
				IsBoomRunning = Not IsBoomRunning
				' Cancel is called inside the Using block, so the source is disposed right after
				' it is cancelled, and the field is then cleared so the next call starts a new
				' source.
				Using m_objBoomButtonCancelToken
					m_objBoomButtonCancelToken.Cancel()
				End Using
				m_objBoomButtonCancelToken = Nothing
				m_objBoomButtonCancelToken = Nothing
			End If

		End If
	End Sub


#End Region
#Region "GetMinMax"

	Public Function GetMinMaxValue(ByVal Arguments As GetMinMaxCallArguments, ByVal UserUnitSettings As Object) As clsNumricMinMaxValueObject
		Try
			' Reads the "Data" table of the caller's table data. Any failure, including a missing
			' table, gives Nothing instead of an exception.
			Return m_objSite.GetMinMaxValue(Arguments.TokenID, Arguments.HouseNumber, Arguments.TargetRoomNumber, Arguments.MenuID, Arguments.RowNumber, Arguments.ColumnNumber, Arguments.OriginTableData.Tables("Data"), UserUnitSettings)
		Catch ex As Exception
		End Try
		Return Nothing

	End Function

#End Region
#Region "CheckValidation"

	Public Function CheckValidition(ByVal Arguments As CheckValidationCallArguments) As clsCheckValidationResult
		Try
			' Same pattern as GetMinMaxValue: the site validates against the "Data" table, and any
			' exception gives Nothing.
			Return m_objSite.CheckValidation(Arguments.TokenID, Arguments.MenuID, Arguments.Value, Arguments.RowNumber, Arguments.ColumnNumber, Arguments.OriginTableData.Tables("Data"), Arguments.TargetHouseNumber, Arguments.TargetRoomNumber)
		Catch ex As Exception
			Return Nothing
		End Try
	End Function

#End Region
#Region "Save"

	Public Sub Save(ByVal Arguments As SaveCallArguments)
		' DataToTransmit is serialized to JSON only for the request log; the request itself
		' carries the DataSet.
		Dim requestDescription As String = String.Format("Data: RequestID = {0} | TokenID = {1} | MenuID = {2} | TargetHouse = {3} | TargetRoom = {4} | ResponseCallBack = {5} | DataToTransmit = {6}",
															Arguments.RequestID,
															Arguments.TokenID,
															Arguments.MenuID,
															Arguments.TargetHouseNumber,
															Arguments.TargetRoomNumber,
															Arguments.ResponseCallback,
															JsonConvert.SerializeObject(Arguments.DataToTransmit))

		WriteLoggerFile("clsRNBLEngine", "Save", 0, 0, $"{System.DateTime.Now.ToString("HH:mm:ss.fff")} - Recieved Save request with the following params: {requestDescription}", 0, config_set.DebugSet.LogRequestResponse, True, "RequestLog", True, True)

		SyncLock m_objRequestDetails
		ResetRequest()
		' Saves are updates at Realtime priority. SetDetails copies the DataSet, and CreateRequest
		' copies it again for each house, so later changes by the caller do not reach the queued
		' request.
		m_objRequestDetails.SetDetails(Arguments.RequestID, Arguments.TokenID, eRequestTypes.RT_UPDATE, eRequestKind.Save, _
									   ePriority.Realtime, ePersonality.European, Arguments.ClientLanguageIndex, New List(Of Integer)(New Integer() {Arguments.TargetHouseNumber}), Arguments.MenuID, _Data:=Arguments.DataToTransmit, _RequestRoomNumber:=Arguments.TargetRoomNumber)
		Try
			CreateRequest(Arguments.ResponseCallback)
			m_objSite.AddNewRequest(m_objRequest)
		Catch ex As Exception
			WriteErrorToFile("clsRNBLEngine", "Save", 0, 0, $"Failed creating a new request and adding to queue. Exception: {ex}")
		End Try
		End SyncLock
	End Sub

#End Region
#Region "SendToAll"

	Public Sub SendToAll(ByVal Arguments As SendToAllCallArguments)
		' Validation runs first and fills the site's SendToAllErrors and m_listSuitableHouses,
		' which the rest of this method reads.
		m_objSite.ValidSendToAll(Arguments.TargetHouseNumber, Arguments.DestinationHousesList, Arguments.TokenID, Arguments.MenuID)
		If m_objSite.SendToAllErrors.Count <> 0 Then
			For Each kvpError As KeyValuePair(Of Integer, Dictionary(Of eRNBLResult, String)) In m_objSite.SendToAllErrors
				' Each error entry maps a house to a dictionary, and only its first result and
				' message are reported for that house.
				RaiseEventsToGUI(eEvents.OnSendToAllStatus, kvpError.Key, kvpError.Value.Keys(0), kvpError.Value.Values(0))
			Next
		End If

		' The request is queued only when at least one house passed validation. The source house
		' goes to CreateRequest as RequestedControllerToSendToAll, and SetDetails copies the
		' suitable-house list into the request.
		If m_objSite.m_listSuitableHouses.Count <> 0 Then
			SyncLock m_objRequestDetails
			ResetRequest()

			m_objRequestDetails.SetDetails(Arguments.RequestID, Arguments.TokenID, eRequestTypes.RT_UPDATE, eRequestKind.SendToAll, _
										   ePriority.Realtime, ePersonality.European, Arguments.ClientLanguageIndex, _
										   m_objSite.m_listSuitableHouses, Arguments.MenuID, _Data:=Arguments.DataToTransmit, _RequestRoomNumber:=Arguments.TargetRoomNumber)
			Try
				CreateRequest(Arguments.ResponseCallback, Arguments.TargetHouseNumber)
				m_objSite.AddNewRequest(m_objRequest)
			Catch ex As Exception
				WriteErrorToFile("clsRNBLEngine", "SendToAll", 0, 0, $"Failed creating a new request and adding to queue. Exception: {ex}")
			End Try
			End SyncLock
		End If
	End Sub

	Public Sub CancelSendToAll(ByVal Arguments As CancelSendToAllCallArguments)
		Try
			' Errors from the site are swallowed without logging.
			m_objSite.CancelSendToAll(Arguments.TokenID, Arguments.MenuID, Arguments.HouseNumber, Arguments.TargetRoomNumber)
		Catch ex As Exception

		End Try
	End Sub

#End Region
#Region "StopSiren"

	Public Sub StopSiren(ByVal Arguments As StopSirenCallArguments)
		SyncLock m_objRequestDetails
		ResetRequest()
		' A siren stop is an update at High priority aimed at one house and room.
		m_objRequestDetails.SetDetails(Arguments.RequestID, Arguments.TokenID, eRequestTypes.RT_UPDATE, eRequestKind.StopSiren, _
									   ePriority.High, ePersonality.European, Arguments.ClientLanguageIndex, New List(Of Integer)(New Integer() {Arguments.HouseNumber}), _RequestRoomNumber:=Arguments.TargetRoomNumber)
		Try
			CreateRequest(Arguments.ResponseCallBack)
			m_objSite.AddNewRequest(m_objRequest)
		Catch ex As Exception
			WriteErrorToFile("clsRNBLEngine", "StopSiren", 0, 0, $"Failed creating a new request and adding to queue. Exception: {ex}")
		End Try
		End SyncLock
	End Sub

#End Region
#Region "GetSiteControllersInfo"

	Public Sub GetSiteControllersInfo(ByVal Arguments As GetSiteControllersInfoCallArguments)
		''Start building the request parameters
		Dim requestDescription As String = String.Format("Data: RequestID = {0} | TokenID = {1} | ResponseCallBack = {2}",
														 Arguments.RequestID,
														 Arguments.TokenID,
														 Arguments.ResponseCallback)
		WriteLoggerFile("clsRNBLEngine", "GetSiteControllersInfo", 0, 0, $"{System.DateTime.Now.ToString("HH:mm:ss.fff")} - Recieved GetSiteControllersInfo request with the following params: {requestDescription}", 0, config_set.DebugSet.LogRequestResponse, True, "RequestLog", True, True)

		SyncLock m_objRequestDetails
		ResetRequest()
		' There is no target list, so SetDetails targets house 1. The language is the Lang value 0
		' and the menu-ID slot is 0.
		m_objRequestDetails.SetDetails(Arguments.RequestID, Arguments.TokenID, eRequestTypes.RT_GET, eRequestKind.SiteControllersInfo, _
									   ePriority.High, ePersonality.Israeli, CType(0, Lang), Nothing, 0)
		Try
			CreateRequest(Arguments.ResponseCallback)
			m_objSite.AddNewRequest(m_objRequest)
		Catch ex As Exception
			WriteErrorToFile("clsRNBLEngine", "GetSiteControllersInfo", 0, 0, $"Failed creating a new request and adding to queue. Exception: {ex}")
		End Try
		End SyncLock
	End Sub

#End Region
#Region "GetControllerStatus"

	Public Sub GetControllerStatus(ByVal Arguments As GetControllerStatusCallArguments)
		' Start building the request parameters
		Dim requestDescription As String = String.Format("Data: RequestID = {0} | TokenID = {1} | TargetHouse = {2} | TargetRoom = {3} | ResponseCallBack = {4}",
														 Arguments.RequestID,
														 Arguments.TokenID,
														 Arguments.TargetHouseNumber,
														 Arguments.TargetRoomNumber,
														 Arguments.ResponseCallBack)
		WriteLoggerFile("clsRNBLEngine", "GetControllerStatus", 0, 0, $"{System.DateTime.Now.ToString("HH:mm:ss.fff")} - Recieved GetControllerStatus request with the following params: {requestDescription}", 0, config_set.DebugSet.LogRequestResponse, True, "RequestLog", True, True)

		SyncLock m_objRequestDetails
		ResetRequest()
		Dim TargetHouses As List(Of Integer) = (New Integer() {Arguments.TargetHouseNumber}).ToList()
		m_objRequestDetails.SetDetails(Arguments.RequestID, Arguments.TokenID, eRequestTypes.RT_GET, eRequestKind.ControllerStatus, _
									   ePriority.Regular, ePersonality.Israeli, Arguments.ClientLanguageIndex, New List(Of Integer)(TargetHouses), _RequestRoomNumber:=Arguments.TargetRoomNumber)

		Try
			CreateRequest(Arguments.ResponseCallBack)
			' The request is handed to the site's status call with the house number, not to
			' AddNewRequest.
			m_objSite.GetControllerStatus(Arguments.TargetHouseNumber, m_objRequest)
		Catch ex As Exception
			WriteErrorToFile("clsRNBLEngine", "GetControllerStatus", 0, 0, $"Failed creating a new request and adding to queue. Exception: {ex}")
		End Try
		End SyncLock

	End Sub


#End Region
#Region "System Lock"
	Public Sub SystemLocked(ByVal HouseNumber As Integer)
		m_objSite.SystemLocked(HouseNumber)
	End Sub


#End Region

#Region "Run Com Test"

	Public Function RunComTest(ByVal Arguments As ComTestCallArguments) As Boolean
		WriteLoggerFile("clsRNBLEngine", "RunComTest", 0, 0, $"Starting Com test on com:{Arguments.ComPort}, BaudRate:{Arguments.Baudrate}, House #:{Arguments.HouseNumber}", 0, False)

		''Validate if there is a running Com test 
		If m_objComTestCommunication IsNot Nothing Then
			WriteLoggerFile("clsRNBLEngine", "RunComTest", 0, 0, $"Com test already running, returning FALSE to client", 0, False)
			Return False
		End If

		''Create a new Com test communication manager 
		m_objComTestCommunication = New Communication.CommunicationManager()
		m_intComTestHouseNumber = Arguments.HouseNumber
		m_objComTestCallback = Arguments.ResponseCallBack
		m_objComTestResult = New clsComTestResult()

		Try
			m_objComTestCommunication = New Communication.CommunicationManager(Protocols.ProtocolObject,
																			   TransportersType.LOCAL_COM_TEST,
																			   1,
																			   m_actionComtTestConnectionComplete,
																			   m_actionComtTestConnectionShutdown,
																			   m_actionComtTestDisconnectionComplete,
																			   EventManagerObj,
																			   modConsts.LogsFolder,
																			   modConsts.GatewayInboxFolder,
																			   modConsts.GatewayOutboxFolder,
																			   modConsts.GatewayCompleteFolder,
																			   modConsts.GatewayErrorFolder,
																			   0,
																			   Nothing,
																			   255,
																			   90000,
																			   Arguments.ComPort,
																			   Arguments.Baudrate)
			' True below means the test started. The pass or fail result reaches the caller later
			' through the stored callback, from HandleComTestConnectionProccessComplete.
			m_objComTestCommunication.Connect(90000, Arguments.ComPort, Arguments.Baudrate)

		Catch ex As Exception
			WriteErrorToFile("clsRNBLEngine", "RunComTest", 0, 0, ex.ToString, 0, False)
			' Clearing the manager after a failed setup lets the next RunComTest start.
			m_objComTestCommunication = Nothing
			Return False

		End Try

		Return True

	End Function

	''' <summary>
	''' Connection complete action for COM TEST: reports to the caller's callback whether the port
	''' opened (OK) or not (COM_ERROR with the communication error), then frees the test manager.
	''' </summary>
	Private Sub HandleComTestConnectionProccessComplete(ByVal ConnectResult As Object)
		' The manager is taken into a local and the field cleared before Disconnect, so a new test
		' can start and a second completion call returns at the Nothing check.
		Dim objCommunication = m_objComTestCommunication
		If objCommunication Is Nothing Then Exit Sub
		If CBool(ConnectResult) Then
			m_objComTestResult = New clsComTestResult(eComTestResult.OK, objCommunication.CommunicationError, String.Empty)
		Else
			m_objComTestResult = New clsComTestResult(eComTestResult.COM_ERROR, objCommunication.CommunicationError, objCommunication.CommunicationError.ErrorCode.ToString())
		End If
		m_objComTestCommunication = Nothing
		Try
			objCommunication.Disconnect()
		Catch ex As Exception
			WriteErrorToFile("clsRNBLEngine", "HandleComTestConnectionProccessComplete", 0, 0, ex.ToString, 0, False)
		End Try
		' The callback is stored as Object; if it is not a ComTestCallback, nothing is reported.
		Dim objCallback = TryCast(m_objComTestCallback, ComTestCallback)
		If objCallback IsNot Nothing Then objCallback(If(CBool(ConnectResult), eRNBLResult.API_SUCCESS, eRNBLResult.API_ERROR), m_intComTestHouseNumber, m_objComTestResult)
	End Sub

	''' <summary>
	''' This is the Disconnection complete action for COM TEST .. IT IS NOT USED IN RNBL
	''' </summary>
	''' <param name="DisconnectDevice"></param>
	''' <remarks></remarks>
	Private Sub HandleComTestDisconnectionProccessComplete(ByVal DisconnectDevice As Boolean)

	End Sub

	''' <summary>
	''' This is the "Connection was shutdown" action for COM TEST .. IT IS NOT USED IN RNBL
	''' </summary>
	''' <param name="ShutDownData"></param>
	''' <remarks></remarks>
	Private Sub HandleComTestConnectionShutDown(ByVal ShutDownData As Object)

	End Sub

#End Region
#Region "Get Last Data Tables"

	Public Function GetHistoryTables(ByVal Arguments As GetHistoryTablesCallArguments) As Dictionary(Of Integer, Dictionary(Of Integer, String))
		Try
			' One entry per site controller, keyed by ControlNumber. Two controllers with the same
			' number make Add throw, which is logged and gives Nothing.
			Dim retHistoryTables As New Dictionary(Of Integer, Dictionary(Of Integer, String))

			For Each controller As cController In m_objSite.Controllers
				retHistoryTables.Add(controller.ControlNumber, controller.MenuManager.HistoryTableMenuItems)
			Next

			Return retHistoryTables
		Catch ex As Exception
			WriteErrorToFile("clsRnblEngine", "GetHistoryTables", 0, 0, ex.ToString)
		End Try
		Return Nothing
	End Function
#End Region
#Region "SystemInfoCallArguments"

	Public Function GetHouseInfo(ByVal HouseNumber As Integer) As Dictionary(Of String, String)
		' The house must be among the site controllers: FirstOrDefault gives Nothing for an
		' unknown house, and the call on it then throws to the caller.
		Return (From x As cController In m_objSite.Controllers Where x.ControlNumber = HouseNumber).FirstOrDefault().CreateHouseInfo()
	End Function

	Public Function GetHouseInfoDT(ByVal HouseNumber As Integer) As DataTable
		' Same precondition as GetHouseInfo: an unknown house number throws instead of returning
		' Nothing.
		Return (From x As cController In m_objSite.Controllers Where x.ControlNumber = HouseNumber).FirstOrDefault().CreateHouseInfoForCollect()
	End Function

#End Region
#Region "Main Screen Read Process"

	Private Sub StartMainScreenReadProcess()
		' Starts the site's main-screen manager once; the flag is cleared only by the rescans.
		If m_boolisMainScreenProcessRunning = False Then
			WriteLoggerFile("clsRNBLEngine", "StartMainScreenReadProcess", 0, 0, "StartMainScreenRequestsManager", 0, True, False, "", False, True, "", True)
			m_objSite.StartMainScreenRequestsManager()
			m_boolisMainScreenProcessRunning = True
		End If
	End Sub

#End Region
#Region "Scan Farm Process Events"

	Private Sub OnBeforeSearchRange()
		' Progress messages use code -1 and are suppressed for VELVONO_NET, which gets its
		' progress from SiteControllersInfoProgress.
		If m_enumConfiguration <> eInterfaceConfiguration.VELVONO_NET Then
			WriteLoggerFile("clsRNBLEngine", "OnBeforeSearchRange", 0, 0, "Initializing Controller")
			RaiseEventsToGUI(eEvents.OnSystemNotification, 0, 0, Nothing, eNotificationType.NT_Message, -1, "Initializing Controller")
		End If
	End Sub

	Private Sub OnBeforeLoadingControllerLayout()
		If m_enumConfiguration <> eInterfaceConfiguration.VELVONO_NET Then
			WriteLoggerFile("clsRNBLEngine", "OnBeforeLoadingControllerLayout", 0, 0, "Loading Controller Configuration")
			RaiseEventsToGUI(eEvents.OnSystemNotification, 0, 0, Nothing, eNotificationType.NT_Message, -1, "Loading Controller Configuration")
		End If
	End Sub

	Private Sub OnAfterCachingTable(ByVal eventParam As Object)
		' eventParam is late-bound, so its members are resolved at run time. The caching progress
		' is re-raised on EventManagerObj as an all-controllers scan progress in the LOADING
		' state.
		EventManagerObj.Raise_Event(clsEventsManager.Events.AllControllersScanProgress, New clsHouseScan(eventParam.intHouseNumber, eScanUpdateType.LOAD_CONTROLLER_DATA, eScanUpdateResult.LOADING, eScanUpdateMessage.LOADING, eventParam.strPersantage, ""), 0, Nothing, 0, "OnAfterCachingTable")
	End Sub

	Private Sub ScanProgress(ByVal eventParam As Object)
		' Forwarded to the GUI, but RaiseEventsToGUI drops scan progress while a background rescan
		' is running; the log line is written in every case.
		RaiseEventsToGUI(eEvents.OnScanProgress, eventParam.intHouseNumber, 0, eventParam)
		WriteLoggerFile(RNBL_TOKENID, "ScanProgress", 0, 0, $"{eventParam.eScanUpdateResult.ToString} {eventParam.eScanUpdateType.ToString} {eventParam.strController}", 0, True, False, "", False, True)

	End Sub

	Private Sub SiteControllersInfoProgress(ByVal eventParam As Object)
		If m_enumConfiguration = eInterfaceConfiguration.VELVONO_NET Then
			RaiseEventsToGUI(eEvents.OnSiteControllersInfoProgress, eventParam.controllersInfo, eventParam.housesStatus)
		End If
	End Sub

	Private Sub SendKeepAliveSignal()
		' Runs on the timer's thread-pool thread. The extra arguments are ignored, because
		' RaiseEventsToGUI reads none for OnKeepAlive.
		RaiseEventsToGUI(eEvents.OnKeepAlive, Nothing, eNotificationType.KeepAliveSignal)
	End Sub

	Private Sub LoadProgress(ByVal eventParam As Object)
		If m_enumConfiguration = eInterfaceConfiguration.TOUCH Then
			' Only TOUCH shows load progress, and the event payload becomes the message text.
			RaiseEventsToGUI(eEvents.OnSystemNotification, 0, 0, Nothing, eNotificationType.NT_Message, -1, eventParam)
		End If
	End Sub

	Private Sub ColdStartNotification(ByVal eventParam As Object)
		' eventParam holds the house and room, and the third argument is the ColdStart type that
		' RaiseEventsToGUI reads from position 2. The same value is also passed on as the token
		' ID.
		RaiseEventsToGUI(eEvents.OnSystemNotification, eventParam(0), eventParam(1), eNotificationType.ColdStart)
	End Sub

	Private Sub DisconnectionCompleteNotification(ByVal eventParam As Object)
		RaiseEventsToGUI(eEvents.OnSystemNotification, 0, 0, eNotificationType.DisconnectionComplete)
	End Sub

	Private Sub OnPingOK(ByVal PingData As Object)
		' The payload is indexed by position: index 0 is the house and index 2 the room; index 1
		' is not read here.
		Dim intPingHouseNumber As Integer = CInt(PingData(0))

		Dim intPingRoomNumber As Integer = CInt(PingData(2))
		' A known house gets the room added. A new house becomes Pigs with that room when the room
		' is above 0, and Birds with no rooms otherwise. For example, pings (4,_,2) then (4,_,3)
		' give house 4 as Pigs with rooms 2 and 3, while (5,_,0) gives house 5 as Birds.
		If m_listFoundHouses.ContainsKey(intPingHouseNumber) Then
			m_listFoundHouses(intPingHouseNumber).Rooms.Add(New clsRoomStatus With {.RoomNumber = intPingRoomNumber, .ConnectionStatus = eConnectionStatus.Connected})
		Else
			Dim objHouseStatus As New clsHouseStatus
			objHouseStatus.HouseNumber = intPingHouseNumber
			If intPingRoomNumber > 0 Then
				objHouseStatus.HouseType = eHouseType.Pigs
				objHouseStatus.Rooms.Add(New clsRoomStatus With {.RoomNumber = intPingRoomNumber, .ConnectionStatus = eConnectionStatus.Connected})
			Else
				objHouseStatus.HouseType = eHouseType.Birds
			End If
			m_listFoundHouses.TryAdd(intPingHouseNumber, objHouseStatus)
		End If
		WriteLoggerFile(RNBL_TOKENID, "OnPingOK", intPingHouseNumber, 0, "Ping Received response OK ", 0, True, False, "", False, True)

		If m_enumConfiguration <> eInterfaceConfiguration.VELVONO_NET Then
			RaiseEventsToGUI(eEvents.OnSystemNotification, intPingHouseNumber, intPingRoomNumber, Nothing, eNotificationType.NT_Message, eSystemMessages.msgControllerFound, "House # " & intPingHouseNumber & " Found")
		End If

	End Sub

	Private Sub OnPingFailed(ByVal PingData As Object)
		Dim intPingHouseNumber As Integer = CInt(PingData(0))
		If m_enumConfiguration <> eInterfaceConfiguration.VELVONO_NET Then
			' This also records HouseNotFound as the current state, so the background loop skips
			' its rescan until a later idle state is recorded. The house number passed along is
			' not read by the state branch.
			RaiseEventsToGUI(eEvents.OnSystemStateChanged, eSystemStates.HouseNotFound, intPingHouseNumber)
		End If

		If m_enumConfiguration <> eInterfaceConfiguration.VELVONO_NET Then
			RaiseEventsToGUI(eEvents.OnSystemNotification, intPingHouseNumber, 0, Nothing, eNotificationType.NT_Error, eSystemError.ErrControllerNotFound, "House # " & intPingHouseNumber & " Not Found")
		End If
	End Sub

	Private Sub OnPingFinished()
		If m_enumConfiguration <> eInterfaceConfiguration.VELVONO_NET Then
			' The GUI gets a snapshot list of the houses found so far, not the live map.
			RaiseEventsToGUI(eEvents.OnHousesFound, m_listFoundHouses.Values.ToList)
		End If
		WriteLoggerFile(RNBL_TOKENID, "OnPingFinished", 0, 0, "Received OnPingFinished", 0, True, False, "", False, True)
	End Sub

	Private Sub OnLoadControllerStart(ByVal HouseNumber As Integer)
		' Raised in every configuration; the state also becomes m_SystemState, which the
		' background loop checks.
		RaiseEventsToGUI(eEvents.OnSystemStateChanged, eSystemStates.Loading, HouseNumber)
	End Sub


	Private Sub OnLoadControllerDoneOK(ByVal ControllerInfo As ExtandControllerInfo)
		Try
			' The record is built from the controller info and keyed by ControllerID, which is
			' also its house number.
			Dim scanedHouse As New clsScanedHouse(ControllerInfo.ControllerID)
			scanedHouse.ControllerMajorVersion = ControllerInfo.ControllerVersionMajor
			scanedHouse.ControllerMinorVersion = ControllerInfo.ControllerVersionMinor
			scanedHouse.ControllerRevisionVersion = ControllerInfo.ControllerVersionRevision
			scanedHouse.ControllerType = ControllerInfo.strControllerType

			scanedHouse.HouseFound = True
			scanedHouse.HouseNumber = ControllerInfo.ControllerID
			scanedHouse.MemoryVersion = ControllerInfo.ControllerMemoryVersion
			scanedHouse.Update(ControllerInfo.strTemperatureUnit, ControllerInfo.strPressureUnit, ControllerInfo.strLengthUnit, ControllerInfo.strCapcityUnit, ControllerInfo.strWeightUnit, ControllerInfo.strVolumeUnit)

			Dim bResult As Boolean
			' In a partial rescan, only houses already known are replaced; an unknown house is not
			' added but is still logged as a success. In a full scan, TryAdd returns False when
			' the house is already present, which is logged as an error.
			If m_isFullRescan = False Then  ''full scan is executed only once in the beggining!
				''scan few houses
				If m_listExistingHouses.ContainsKey(scanedHouse.HouseNumber) Then
					''already know the house
					m_listExistingHouses(scanedHouse.HouseNumber) = scanedHouse
				End If

				bResult = True
			Else
				''first time
				bResult = m_listExistingHouses.TryAdd(scanedHouse.HouseNumber, scanedHouse)
			End If
			If bResult = True Then
				Dim requestDetails As String = $"[{"Received OnLoadControllerDoneOK"}],[{scanedHouse.ControllerType}],[{scanedHouse.ControllerMajorVersion}],[{scanedHouse.ControllerMinorVersion}],[{scanedHouse.ControllerRevisionVersion}],[{scanedHouse.MemoryVersion}]"

				WriteLoggerFile(RNBL_TOKENID, "OnLoadControllerDoneOK", ControllerInfo.ControllerID, 0, requestDetails, 0, True, False, "", False, True)
			Else
				WriteErrorToFile("clsRNBLEngine", "OnLoadControllerDoneOK", ControllerInfo.ControllerID, 0, "Failed adding house to the concurrent dictionary of existing houses.", 0, False)
			End If

		Catch ex As Exception
			WriteErrorToFile("clsRNBLEngine", "OnLoadControllerDoneOK", ControllerInfo.ControllerID, 0, "Failed adding scanned house to site existing houses for some reason: " & ex.ToString, 0, False)
		End Try
	End Sub

	Private Sub OnLoadControllerFailed(ByVal HouseNumber As Integer)
		Dim res As clsHouseStatus = Nothing
		' Removing the house keeps a failed load out of the count that
		' OnLoadControllersProcessDone uses to decide readiness.
		m_listFoundHouses.TryRemove(HouseNumber, res)
		If m_enumConfiguration <> eInterfaceConfiguration.VELVONO_NET Then
			RaiseEventsToGUI(eEvents.OnSystemNotification, HouseNumber, 0, Nothing, eNotificationType.NT_Error, eSystemError.ErrControllerLoadFailed, "House # " & HouseNumber & " Not Found")
		End If
	End Sub

	Private Sub OnLoadControllersProcessDone()
		WriteLoggerFile(RNBL_TOKENID, "OnLoadControllersProcessDone", 0, 0, "OnLoadControllersProcessDone", 0, True, False, "", False, True)
		If m_enumConfiguration = eInterfaceConfiguration.TOUCH Then
			' Touch needs exactly one found house. Its layout is requested for room 1 with
			' ControllerLayoutChangeCallback, which later triggers RNBLReady. A count of 0, or
			' more than 1, ends in ReadyEmptySite.
			If m_listFoundHouses.Count = 1 Then
				Dim Arguments As GetControllerMenuLayoutCallArguments
				Arguments = New GetControllerMenuLayoutCallArguments(Guid.NewGuid().ToString, RNBL_TOKENID, _
																	 m_listFoundHouses.First().Key, 1, _
																	 AddressOf ControllerLayoutChangeCallback)

				GetControllerLayout(Arguments)
				m_objSite.CheckIfSwitchesChanged()
				' The ID is read outside the request lock, so it belongs to the layout request
				' only if no other thread builds a request in between.
				m_listStrRequestsToIgnore.Add(m_objRequest.ID)
			Else
				Dim strError As String = $"RNBL Can't work as a touch controller with 0 amount of controllers."
				WriteErrorToFile(RNBL_TOKENID, "RNBLReady", 0, 0, strError, 0, False)
				RNBLReadyEmpty()
			End If
		ElseIf m_enumConfiguration = eInterfaceConfiguration.VELVONO_NET Then
			' Velvono_Net asks for the layouts of all found houses in one request. Readiness
			' follows in ControllersLayoutsChangeCallback.
			If m_listFoundHouses.Count > 0 Then
				WriteLoggerFile(RNBL_TOKENID, "RNBLReady", 0, 0, "RNBL waiting for all menu layouts tasks to be done...", 0, True, False, "", False, True)
				GetControllersLayouts(New GetControllersMenuLayoutCallArguments(Guid.NewGuid().ToString, RNBL_TOKENID, m_listFoundHouses.Keys.ToList, 1, AddressOf ControllersLayoutsChangeCallback))
				m_listStrRequestsToIgnore.Add(m_objRequest.ID)
			Else
				WriteErrorToFile(RNBL_TOKENID, "RNBLReady", 0, 0, $"Didn't find any house on site, stopping initialization process.", 0, False)

				RNBLReadyEmpty()
			End If
		End If
	End Sub

	Private Sub OnErrorExecutingRequest(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, _
										ByVal TokenID As String, ByVal ErrData As Object)
		' Error data is turned into text with CStr and sent as an ErrExecutingRequest notification
		' directly, without going through RaiseEventsToGUI.
		RaiseSystemNotificationErrorEvent(HouseNumber, RoomNumber, TokenID, eSystemError.ErrExecutingRequest, CStr(ErrData))
	End Sub

	Private Sub AlarmsChangedEventHandler(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, _
										  ByVal AlarmsChanged As List(Of AlarmData))
		RaiseEventsToGUI(eEvents.OnAlarmChanged, HouseNumber, RoomNumber, AlarmsChanged)
	End Sub

	Private Sub SwitchesChangedEventHandler(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, _
										  ByVal Switches As List(Of clsSwitchInfo))
		RaiseEventsToGUI(eEvents.OnSwitchesChanged, HouseNumber, RoomNumber, Switches)
	End Sub
	Private Sub UnitsChangedEventHandler(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, _
										  ByVal Units As clsUnits)
		RaiseEventsToGUI(eEvents.OnUnitsChanged, HouseNumber, RoomNumber, Units)
	End Sub

	Private Sub ShowNotificationEventHandler(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal TokenID As String, ByVal notificationMessage As String, ByVal notificationType As eNotificationType)
		RaiseEventsToGUI(eEvents.OnSystemNotification, HouseNumber, RoomNumber, TokenID, notificationType, eSystemMessages.msgGeneralMessage, notificationMessage)
	End Sub

	Private Sub TempReminderEventHandler(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, _
										 ByVal TempReminderMsg As clsTempReminderStatus)
		RaiseEventsToGUI(eEvents.OnTempReminderMsgShow, HouseNumber, RoomNumber, TempReminderMsg)
	End Sub

	Private Sub WarningEventHandler(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, _
									ByVal WarningMsg As clsWarningStatus)
		RaiseEventsToGUI(eEvents.OnWarningMsgShow, HouseNumber, RoomNumber, WarningMsg)
	End Sub

	Private Sub SendToAllStatusEventHandler(ByVal HouseNumber As Integer, ByVal Result As eRNBLResult, _
											ByVal ErrMsg As String)
		RaiseEventsToGUI(eEvents.OnSendToAllStatus, HouseNumber, Result, ErrMsg)
	End Sub

	Private Sub SystemLockedOKEventHandler(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal Result As Boolean)
		RaiseEventsToGUI(eEvents.OnSystemLockedOK, HouseNumber, RoomNumber, Result)
	End Sub

	Private Sub SystemUnLockedOKEventHandler(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal Result As Boolean)
		RaiseEventsToGUI(eEvents.OnSystemUnLockedOK, HouseNumber, RoomNumber, Result)
	End Sub

#End Region
#Region "Connect Callbacks"

	Private Sub ConnectRequestResultCallback(ByVal ConnectResultOK As Boolean, ByVal Message As String, ByVal ErrCode As eSystemError)
		' Runs when the hardware connect attempt finishes, and continues the sequence started by
		' InitializeFarm, InitializeTouch or ReScanFarm.
		WriteLoggerFile(RNBL_TOKENID, "ConnectRequestResultCallback", 0, 0, "Connection to Hardware Finish with result of: " & ConnectResultOK.ToString, 0, True, False, "", False, True)
		WriteLoggerFile(RNBL_TOKENID, "ConnectRequestResultCallback", 0, 0, "Message: " & Message & " ErrorCode: " & ErrCode.ToString, 0, True, False, "", False, True)
		If ConnectResultOK = True Then
			' Design mode skips the search and the Connected state and simulates one controller
			' instead.
			If config_set.comm_set.RuntimeMode = Utilities.RuntimeMode.Design Then
				StartDesignProcess()
			Else
				' A missing tables-metadata file ends the flow with an error notification and no
				' Connected state, whether the connect succeeded or failed.
				If ErrCode = eSystemError.ErrTablesMetadataFileNotFound Then
					RaiseEventsToGUI(eEvents.OnSystemNotification, 0, 0, Nothing, eNotificationType.NT_Error, eSystemError.ErrTablesMetadataFileNotFound, Message)
					Exit Sub
				End If
				RaiseEventsToGUI(eEvents.OnSystemStateChanged, eSystemStates.Connected)

				' The search uses whichever mode the constructor set, with no callback. Its
				' results come back through the ping and load events registered on
				' EventManagerObj.
				If m_boolStartSearchProcess Then
					Select Case m_enumSearchMode
						Case SearchMode.ByControllerList
							Search(New SearchCallArguments(Guid.NewGuid().ToString, RNBL_TOKENID, m_listHouseSearchNumbers, 1))
						Case SearchMode.ByHouseRange
							SearchRange(New SearchRangeCallArguments(Guid.NewGuid().ToString, RNBL_TOKENID, m_intHousesSearchRange, m_intMaxHousesInSite, 1))
					End Select
				End If
				' Records the ID of the search request just built, so the engine can tell its own
				' search apart from client requests.
				m_listStrRequestsToIgnore.Add(m_objRequest.ID)
			End If
		Else
			If ErrCode = eSystemError.ErrTablesMetadataFileNotFound Then
				RaiseEventsToGUI(eEvents.OnSystemNotification, 0, 0, Nothing, eNotificationType.NT_Error, eSystemError.ErrTablesMetadataFileNotFound, Message)
				Exit Sub
			End If
			RaiseEventsToGUI(eEvents.OnSystemNotification, 0, 0, Nothing, eNotificationType.NT_Error, eSystemError.ErrEstablisConnection, Message)
		End If
	End Sub

	Private Sub ControllerLayoutChangeCallback(ByVal Result As eRNBLResult, ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal ControllerLayout As clsMenuItem, ByVal RequestID As String)
		WriteLoggerFile(RNBL_TOKENID, "ControllerLayoutChangeCallback", 0, 0, "ControllerLayoutChangeCallback", 0, True, False, "", False, True)
		WriteLoggerFile(RNBL_TOKENID, "ConnectRequestResultCallback", 0, 0, " House Number  " & HouseNumber, 0, True, False, "", False, True)
		' The log lines dump the GUI configuration and search settings, which helps match a touch
		' layout result to its setup.
		WriteLoggerFile(RNBL_TOKENID, "ConnectRequestResultCallback", 0, 0, " Baudrate " & GUIConfigSet.Baudrate & " COM_PORT " & GUIConfigSet.COM_PORT, 0, True, False, "", False, True)
		WriteLoggerFile(RNBL_TOKENID, "ConnectRequestResultCallback", 0, 0, " CommunicationType " & GUIConfigSet.CommunicationType.ToString & " FarmType " & GUIConfigSet.FarmType.ToString, 0, True, False, "", False, True)
		WriteLoggerFile(RNBL_TOKENID, "ConnectRequestResultCallback", 0, 0, " MaxSiteControllers " & GUIConfigSet.MaxSiteControllers & " WorkingFolder " & GUIConfigSet.WorkingFolder, 0, True, False, "", False, True)
		If m_enumSearchMode = SearchMode.ByControllerList Then
			WriteLoggerFile(RNBL_TOKENID, "ConnectRequestResultCallback", 0, 0, " m_listHouseSearchNumbers " & m_listHouseSearchNumbers.Count & " m_intMaxHousesInSite " & m_intMaxHousesInSite, 0, True, False, "", False, True)
		Else
			WriteLoggerFile(RNBL_TOKENID, "ConnectRequestResultCallback", 0, 0, " m_intHousesSearchRange " & m_intHousesSearchRange & " m_intMaxHousesInSite " & m_intMaxHousesInSite, 0, True, False, "", False, True)
		End If
		Try
			' OnMenuChange goes out first, so the GUI has the layout before any readiness state
			' arrives.
			RaiseEventsToGUI(eEvents.OnMenuChange, HouseNumber, RoomNumber, ControllerLayout)
		Catch ex As Exception
			WriteErrorToFile("clsRNBLEngine", "ControllerLayoutChangeCallback", 0, 0, "Can't raise RaiseEventsToGUI: " & ex.ToString)
		End Try
		Try
			' RNBLReady runs on a thread-pool task, so this callback returns to the site at once
			' and the menu caching in RNBLReady does not block it.
			Task.Run(Sub() RNBLReady())
		Catch ex As Exception
			WriteErrorToFile("clsRNBLEngine", "ControllerLayoutChangeCallback", 0, 0, "Can't Task.Run(Sub() RNBLReady(): " & ex.ToString)
		End Try
	End Sub

	Private Sub ControllersLayoutsChangeCallback(ByVal Result As eRNBLResult, ByVal ControllersLayouts As Dictionary(Of Integer, clsControllerLayout))

		WriteLoggerFile(RNBL_TOKENID, "RNBLReady", 0, 0, "RNBL Menu layouts reading done.", 0, True, False, "", False, True)
		WriteLoggerFile(RNBL_TOKENID, "RNBLReady", 0, 0, "RNBLReady" & Result.ToString, 0, True, False, "", False, True)

		' For VELVONO_NET, readiness comes first; the scan flag is cleared and then the layouts go
		' out. SiteType is an extra argument that the OnSiteControllersReady case does not read.
		RNBLReady()
		clsControllerManager.IsInScanProcess = False
		RaiseEventsToGUI(eEvents.OnSiteControllersReady, ControllersLayouts, config_set.comm_set.SiteType)

	End Sub

	''' <summary>
	''' This is called on a thread-pool task for touch, and synchronously for Velvono_Net. For
	''' touch it assumes m_objSite.Controllers holds at least one controller.
	''' </summary>
	Private Sub RNBLReady()
		WriteLoggerFile(RNBL_TOKENID, "RNBLReady", 0, 0, "BEFORE StartMenusCache", 0, True, True, "", False, True)

		' Menus are cached before any readiness event, so the GUI asks for tables only after
		' caching has started.
		m_objSite.StartMenusCache()
		WriteLoggerFile(RNBL_TOKENID, "RNBLReady", 0, 0, "AFTER StartMenusCache", 0, True, True, "", False, True)
		If m_enumConfiguration = eInterfaceConfiguration.TOUCH Then
			WriteLoggerFile(RNBL_TOKENID, "RNBLReady", 0, 0, "BEFORE CheckIfSwitchesChanged", 0, True, True, "", False, True)
			' Controllers(0) is the single touch controller required by the touch checks earlier
			' in the flow.
			RaiseEventsToGUI(eEvents.OnTouchReady, m_objSite.Controllers(0).ControllerInfo)
		End If
		' In a background rescan, BackgroundReady also ends the background phase in
		' RaiseEventsToGUI: the filter flag is cleared and the stopwatch the loop uses for its
		' extra wait is started.
		If m_bDisableSystemStateChangeGuiNotifications = True Then
			RaiseEventsToGUI(eEvents.OnSystemStateChanged, eSystemStates.BackgroundReady)
		Else
			RaiseEventsToGUI(eEvents.OnSystemStateChanged, eSystemStates.Ready)
		End If
		WriteLoggerFile(RNBL_TOKENID, "RNBLReady", 0, 0, "AFTER m_bDisableSystemStateChangeGuiNotifications", 0, True, True, "", False, True)

		WriteLoggerFile(RNBL_TOKENID, "RNBLReady", 0, 0, "AFTER RNBLREADY", 0, True, False, "", False, True)
		' After readiness, the site checks for an idle main screen and arms the request watchdog;
		' only touch also checks the lock state.
		m_objSite.CheckIfMainScreenIdle()
		m_objSite.InitCommandsRequestsWatchDogTimer()
		If m_enumConfiguration = eInterfaceConfiguration.TOUCH Then
			m_objSite.CheckIfSystemLocked()
		End If
	End Sub
	Private Sub RNBLReadyEmpty()
		' When the background flag is set, RaiseEventsToGUI sends this idle state to the GUI as
		' BackgroundReady, not ReadyEmptySite.
		RaiseEventsToGUI(eEvents.OnSystemStateChanged, eSystemStates.ReadyEmptySite)
	End Sub

#End Region

	Private Sub StartDesignProcess()
		' Design mode simulates exactly one controller.
		m_objSite.SimulateControllers(1)
	End Sub

#Region "RaiseEvents"

	''' <summary>
	''' Private selector for RaiseEventsToGUI. Values with no Case there, such as OnDataReady and
	''' OnControllerLockChanged, are logged and otherwise have no effect.
	''' </summary>
	Private Enum eEvents
		OnDataReady
		OnSystemStateChanged
		OnTouchReady
		OnAlarmChanged
		OnMenuChange
		OnControllerLockChanged
		OnSystemNotification
		OnScanProgress
		OnSiteControllersInfoProgress
		OnSiteControllersReady
		OnHousesFound
		OnTempReminderMsgShow
		OnSwitchesChanged
		OnSystemLockedOK
		OnSystemUnLockedOK
		OnUnitsChanged
		OnKeepAlive
		OnSendToAllStatus
		OnWarningMsgShow
	End Enum

	''' <summary>
	''' Central dispatch: EventArguments are read by position for each event and cast to its
	''' parameter types. A wrong count or type throws to the caller, because only the log line is
	''' guarded.
	''' </summary>
	Private Sub RaiseEventsToGUI(ByVal EventToRaise As eEvents, ByVal ParamArray EventArguments() As Object)
		Try
			WriteLoggerFile("clsRNBLEngine", "RaiseEventsToGUI", 0, 0, $"EventToRaise:{EventToRaise.ToString}, EventArguments(0):{If(EventArguments Is Nothing, Nothing, EventArguments(0))} , m_bDisableSystemStateChangeGuiNotifications:{m_bDisableSystemStateChangeGuiNotifications}")
		Catch ex As Exception
			WriteErrorToFile("clsRNBLEngine", "RaiseEventsToGUI", 0, 0, ex.ToString, 0, False)
		End Try
		Select Case EventToRaise
			Case eEvents.OnAlarmChanged
				RaiseAlarmsChangedEvent(CInt(EventArguments(0)), CInt(EventArguments(1)), CType(EventArguments(2), List(Of AlarmData)))

			Case eEvents.OnTempReminderMsgShow
				RaiseShowTempReminder(CInt(EventArguments(0)), CInt(EventArguments(1)), CType(EventArguments(2), clsTempReminderStatus))

			Case eEvents.OnWarningMsgShow
				RaiseShowWarning(CInt(EventArguments(0)), CInt(EventArguments(1)), CType(EventArguments(2), clsWarningStatus))

			Case eEvents.OnSendToAllStatus
				RaiseSendToAllStatus(CInt(EventArguments(0)), CType(EventArguments(1), eRNBLResult), CStr(EventArguments(2)))

			Case eEvents.OnSystemLockedOK
				RaiseSystemLockedOK(CInt(EventArguments(0)), CInt(EventArguments(1)), CBool(EventArguments(2)))

			Case eEvents.OnSystemUnLockedOK
				RaiseSystemUnLockedOK(CInt(EventArguments(0)), CInt(EventArguments(1)), CBool(EventArguments(2)))

			Case eEvents.OnMenuChange
				RaiseEvent OnMenuChange(CInt(EventArguments(0)), CInt(EventArguments(1)), CType(EventArguments(2), clsMenuItem))

			Case eEvents.OnScanProgress
				If m_bDisableSystemStateChangeGuiNotifications Then
				Else
					RaiseEvent OnScanProgress(CInt(EventArguments(0)), CInt(EventArguments(1)), CType(EventArguments(2), clsHouseScan))
				End If

			Case eEvents.OnSiteControllersInfoProgress
				RaiseEvent OnSiteControllersInfoProgress(CType(EventArguments(0), DataSet), CType(EventArguments(1), Dictionary(Of Integer, clsHouseStatus)))

			Case eEvents.OnSystemNotification
				' The notification type is read from the third argument, and the rest of the
				' arguments are read by position for that type.
				Select Case CType(EventArguments(2), eNotificationType) 'NotificationType
					Case eNotificationType.NT_Error
						RaiseSystemNotificationErrorEvent(CInt(EventArguments(0)), CInt(EventArguments(1)), CStr(EventArguments(3)), CType(EventArguments(4), eSystemError), CStr(EventArguments(5)))

					Case eNotificationType.NT_Message
						RaiseSystemNotificationMessageEvent(CInt(EventArguments(0)), CInt(EventArguments(1)), CStr(EventArguments(3)), CType(EventArguments(4), eSystemMessages), CStr(EventArguments(5)))

					Case eNotificationType.NT_Warning
						RaiseSystemNotificationWarningEvent(CInt(EventArguments(0)), CInt(EventArguments(1)), CStr(EventArguments(3)), CType(EventArguments(4), eSystemMessages), EventArguments(5))

					Case eNotificationType.ColdStart
						RaiseSystemNotificationColdStartEvent(CInt(EventArguments(0)), CInt(EventArguments(1)), CStr(EventArguments(2)))

					Case eNotificationType.DisconnectionComplete
						RaiseSystemNotificationDisconnectionCompleteEvent(CInt(EventArguments(0)), CInt(EventArguments(1)), CStr(EventArguments(2)))
				End Select

			Case eEvents.OnSystemStateChanged
				' The state is recorded before any filtering, so the background loop sees
				' suppressed states too. This is the only place m_SystemState changes.
				m_SystemState = CType(EventArguments(0), eSystemStates)
				If m_bDisableSystemStateChangeGuiNotifications = True Then
					' While a background rescan runs, any of the four idle states ends it: the
					' flag is cleared, the stopwatch is started and the GUI gets BackgroundReady.
					' Connecting is dropped, and other states such as Loading pass through.
					If m_SystemState = eSystemStates.Ready Or
							m_SystemState = eSystemStates.ReadyEmptySite Or
							m_SystemState = eSystemStates.BackgroundReady Or
							m_SystemState = eSystemStates.ScanTimeout Then
						''when bakground scan  ended completely,  g.u.i will get a BackgroundReady msg, and no more g.u.i events will be raised (when m_bDisabl...=true).
						''we start m_stopwatchBackgroundScanFinished stop watch in order to wait again before checking if a scan is needed.
						m_bDisableSystemStateChangeGuiNotifications = False
						m_stopwatchBackgroundScanFinished.Start()
						WriteLoggerFile("clsRNBLEngine", "RaiseEventsToGUI", 0, 0, $"raising backgroundReady, starting m_stopwatchBackgroundScanFinished stop watch. ")
						RaiseSystemStateChangedEvent(eSystemStates.BackgroundReady)

					Else
						If m_SystemState <> eSystemStates.Connecting Then
							WriteLoggerFile("clsRNBLEngine", "RaiseEventsToGUI (new code)", 0, 0, $"EventToRaise:{EventToRaise.ToString}, EventArguments(0):{If(EventArguments Is Nothing, Nothing, EventArguments(0))} , m_bDisableSystemStateChangeGuiNotifications:{m_bDisableSystemStateChangeGuiNotifications}")

							RaiseSystemStateChangedEvent(CType(EventArguments(0), eSystemStates))
						Else
							WriteLoggerFile("clsRNBLEngine", "RaiseEventsToGUI", 0, 0, "not!! raising")
						End If
					End If
				Else
					RaiseSystemStateChangedEvent(CType(EventArguments(0), eSystemStates))
				End If

			Case eEvents.OnTouchReady
				RaiseEvent OnTouchReady(CType(EventArguments(0), ControllerInfo))

			Case eEvents.OnSiteControllersReady
				RaiseEvent OnSiteControllersReady(CType(EventArguments(0), Dictionary(Of Integer, clsControllerLayout)))

			Case eEvents.OnHousesFound
				RaiseEvent OnHousesFound(CType(EventArguments(0), List(Of clsHouseStatus)))

			Case eEvents.OnSwitchesChanged
				RaiseEvent OnSwitchesChanged(CInt(EventArguments(0)), CInt(EventArguments(1)), CType(EventArguments(2), List(Of clsSwitchInfo)))

			Case eEvents.OnUnitsChanged
				RaiseEvent OnUnitsChanged(CInt(EventArguments(0)), CInt(EventArguments(1)), CType(EventArguments(2), clsUnits))
			Case eEvents.OnKeepAlive
				RaiseEvent OnKeepAlive()
		End Select
	End Sub

	''' <summary>
	''' Fills the shared notification object and list and raises them; see the field note on reuse.
	''' </summary>
	Private Sub RaiseSystemNotificationErrorEvent(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal TokenID As String, ByVal ErrCode As eSystemError, ByVal ErrorMessage As String)
		Try
			m_listObjSystemNotification.Clear()
			m_objSystemNotification.ErrCode = ErrCode
			m_objSystemNotification.NotificationType = eNotificationType.NT_Error
			m_objSystemNotification.NotificationMessage = ErrorMessage
			m_listObjSystemNotification.Add(m_objSystemNotification)
			WriteLoggerFile("clsRNBLEngine", "RaiseSystemNotificationErrorEvent", 0, 0, "Raising error notification to UI!", 0, False)
			RaiseEvent OnSystemNotification(HouseNumber, RoomNumber, TokenID, m_listObjSystemNotification)
		Catch ex As Exception
			WriteErrorToFile("clsRNBLEngine", "RaiseSystemNotificationErrorEvent", 0, 0, "Can't raise error notification to UI: " & ex.ToString)
		End Try
	End Sub

	Private Sub RaiseSystemNotificationMessageEvent(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal TokenID As String, ByVal MsgCode As eSystemMessages, ByVal InfoMessage As String)
		Try
			m_listObjSystemNotification.Clear()
			m_objSystemNotification.ErrCode = MsgCode
			m_objSystemNotification.NotificationType = eNotificationType.NT_Message
			m_objSystemNotification.NotificationMessage = InfoMessage
			m_listObjSystemNotification.Add(m_objSystemNotification)
			WriteLoggerFile("clsRNBLEngine", "RaiseSystemNotificationMessageEvent", 0, 0, "Raising message notification to UI!", 0, False)
			RaiseEvent OnSystemNotification(HouseNumber, RoomNumber, TokenID, m_listObjSystemNotification)
		Catch ex As Exception
			WriteErrorToFile("clsRNBLEngine", "RaiseSystemNotificationMessageEvent", 0, 0, "Can't raise message notification to UI: " & ex.ToString)

		End Try
	End Sub

	Private Sub RaiseSystemNotificationWarningEvent(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal TokenID As String, ByVal MsgCode As eSystemMessages, ByVal WarningMessage As Object)
		Try
			m_listObjSystemNotification.Clear()
			m_objSystemNotification.ErrCode = MsgCode
			m_objSystemNotification.NotificationType = eNotificationType.NT_Warning
			m_objSystemNotification.NotificationMessage = CStr(WarningMessage)
			m_listObjSystemNotification.Add(m_objSystemNotification)
			WriteLoggerFile("clsRNBLEngine", "RaiseSystemNotificationWarningEvent", 0, 0, "Raising warning notification to UI!", 0, False)
			RaiseEvent OnSystemNotification(HouseNumber, RoomNumber, TokenID, m_listObjSystemNotification)
		Catch ex As Exception
			WriteErrorToFile("clsRNBLEngine", "RaiseSystemNotificationWarningEvent", 0, 0, "Can't raise warmomg notification to UI: " & ex.ToString)

		End Try
	End Sub
	Private Sub RaiseSystemNotificationColdStartEvent(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal TokenID As String)
		Try
			' Cold start uses a fresh list and object, so this notification does not share state
			' with the error, message and warning raises.
			Dim lsNotification As New List(Of clsSystemNotification)
			Dim objNotification As New clsSystemNotification
			objNotification.NotificationType = eNotificationType.ColdStart
			objNotification.ErrCode = eSystemError.ErrNONE
			objNotification.NotificationMessage = String.Empty
			lsNotification.Add(objNotification)
			WriteLoggerFile("clsRNBLEngine", "RaiseSystemNotificationColdStartEvent", 0, 0, "Raising Cold Start notification to UI!", 0, False)
			RaiseEvent OnSystemNotification(HouseNumber, RoomNumber, TokenID, lsNotification)
		Catch ex As Exception
			WriteErrorToFile("clsRNBLEngine", "RaiseSystemNotificationColdStartEvent", 0, 0, "Can't raise Cold Start notification to UI: " & ex.ToString)
		End Try
	End Sub
	Private Sub RaiseSystemNotificationDisconnectionCompleteEvent(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal TokenID As String)
		Try
			Dim lsNotification As New List(Of clsSystemNotification)
			Dim objNotification As New clsSystemNotification
			objNotification.NotificationType = eNotificationType.DisconnectionComplete
			objNotification.ErrCode = eSystemError.ErrNONE
			objNotification.NotificationMessage = String.Empty
			lsNotification.Add(objNotification)
			WriteLoggerFile("clsRNBLEngine", "RaiseSystemNotificationDisconnectionCompleteEvent", 0, 0, "Raising Disconnection Complete notification to UI!", 0, False)
			RaiseEvent OnSystemNotification(HouseNumber, RoomNumber, TokenID, lsNotification)
		Catch ex As Exception
			WriteErrorToFile("clsRNBLEngine", "RaiseSystemNotificationDisconnectionCompleteEvent", 0, 0, "Can't raise Disconnection Complete notification to UI: " & ex.ToString)
		End Try
	End Sub


	''' <summary>
	''' Raises the event directly, skipping both the m_SystemState update and the background
	''' filtering in RaiseEventsToGUI.
	''' </summary>
	Public Sub RaiseSystemStateChangedEvent(ByVal enumNewState As eSystemStates)
		RaiseEvent OnSystemStateChanged(enumNewState)
	End Sub


	Private Sub RaiseAlarmsChangedEvent(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal alarms As List(Of AlarmData))
		RaiseEvent OnAlarmChanged(HouseNumber, RoomNumber, alarms)
	End Sub

	Private Sub RaiseSwitchesChangedEvent(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal Switches As List(Of clsSwitchInfo))
		RaiseEvent OnSwitchesChanged(HouseNumber, RoomNumber, Switches)
	End Sub
	Private Sub RaiseControllerOverviewStatusChanged(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal OverviewStatus As clsOverviewStatus)
		RaiseEvent OnControllerDTChanged(HouseNumber, RoomNumber, OverviewStatus)
	End Sub

	Private Sub RaiseSystemLockedOK(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal Result As Boolean)
		RaiseEvent OnSystemLockedOK(HouseNumber, RoomNumber, Result)
	End Sub

	Private Sub RaiseSystemUnLockedOK(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal Result As Boolean)
		RaiseEvent OnSystemUnLockedOK(HouseNumber, RoomNumber, Result)
	End Sub

	Private Sub RaiseShowTempReminder(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal TempReminderMsg As clsTempReminderStatus)
		RaiseEvent OnTempReminderMsgShow(HouseNumber, RoomNumber, TempReminderMsg)
	End Sub


	Private Sub RaiseShowWarning(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal WarningMsg As clsWarningStatus)
		RaiseEvent OnWarningMsgShow(HouseNumber, RoomNumber, WarningMsg)
	End Sub

	Private Sub RaiseSendToAllStatus(ByVal HouseNumber As Integer, ByVal Result As eRNBLResult, ByVal ErrMsg As String)
		RaiseEvent OnSendToAllStatus(HouseNumber, Result, ErrMsg)
	End Sub



	''' <summary>
	''' Goes through RaiseEventsToGUI, whose OnMenuChange case casts the menu argument to
	''' clsMenuItem.
	''' </summary>
	Private Sub RaiseControllerMenuChanged(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal newMenu As cMenu)
		RaiseEventsToGUI(eEvents.OnMenuChange, HouseNumber, RoomNumber, newMenu)
	End Sub


	Private Sub TableEditModeEndedEventHandler(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal TokenID As String, ByVal TableID As Integer)
		RaiseEvent OnTableExitEditMode(HouseNumber, RoomNumber, TokenID, TableID)
	End Sub

#End Region
#Region "Create Request"

	Private Sub ResetRequest()
		' The builder is reset before each use so fields from the previous request do not carry
		' over.
		If m_objRequestDetails IsNot Nothing Then
			m_objRequestDetails.Reset()
		End If
	End Sub

	Private Sub CreateRequest(Optional ByVal RequestCallback As Object = Nothing, Optional ByVal RequestedControllerToSendToAll As Integer = 0)
		' Builds the request header from the builder fields. This is the only place m_objRequest
		' is assigned, and the caller must hold the m_objRequestDetails lock around building and
		' queueing.
		m_objRequest = New RNBLRequest(m_objRequestDetails.mRequestID, m_objRequestDetails.mRequestTokenID, _
									   m_objRequestDetails.mRequestKind, m_objRequestDetails.mRequestPriority, _
									   m_objRequestDetails.mRequestPersonality, m_objRequestDetails.mRequestClientLanguage, _
									   m_objRequestDetails.mRequestType, RequestCallback, RequestedControllerToSendToAll)

		WriteLoggerFile(RNBL_TOKENID, "CreateRequest", 0, 0, "Create New Request: " & "[Name:" & m_objRequestDetails.mRequestKind.ToString & "]," & "[ID:" & m_objRequest.ID & "]", 0, False, False, "", False, True)
		Dim ReqProperties As RequestProperties
		' One RequestProperties per target house, each with the same room, menu, row and column.
		' For example, targets {2,5}, room 1 and menu 10 give two properties that differ only in
		' HouseNumber.
		For Each _intHouse As Integer In m_objRequestDetails.mTargetHouseNumber
			ReqProperties = New RequestProperties
			ReqProperties.HouseNumber = _intHouse
			ReqProperties.RoomNumber = m_objRequestDetails.mTargetRoomNumber
			ReqProperties.RequestedMenuID = m_objRequestDetails.mRequestedMenuID
			' The menu ID is also used as the controller-commands ID.
			ReqProperties.RequestedControllerCommandsID = m_objRequestDetails.mRequestedMenuID
			' RowNumber and ColumnNumber are Short, so the Integer values narrow on assignment;
			' the default -1 stays -1, and values outside the Short range throw OverflowException.
			ReqProperties.RowNumber = m_objRequestDetails.mRowNumber
			ReqProperties.ColumnNumber = m_objRequestDetails.mColumbNumber
			If m_objRequestDetails.mDataToSave IsNot Nothing Then
				' Each house gets its own DataSet copy, so the site can change one house's data
				' without touching the others.
				ReqProperties.Value = m_objRequestDetails.mDataToSave.Copy
			Else
				ReqProperties.Value = m_objRequestDetails.mValue
			End If
			m_objRequest.Properties.Add(ReqProperties)
		Next
	End Sub

#End Region
#Region "Defined Types"

	''' <summary>
	''' A mutable builder whose fields mirror RNBLRequest and RequestProperties. SetDetails always
	''' starts from Reset, so optional arguments the caller leaves out fall back to -1, 0 or
	''' Nothing.
	''' </summary>
	Private Class RequestDetails
		Public mRequestID As String
		Public mRequestTokenID As String
		Public mRequestType As eRequestTypes
		Public mRequestKind As eRequestKind
		Public mRequestPriority As ePriority
		Public mRequestPersonality As ePersonality
		Public mRequestClientLanguage As Lang
		Public mTargetHouseNumber As List(Of Integer)
		Public mTargetRoomNumber As Integer
		Public mRequestedMenuID As Integer
		Public mRowNumber As Integer
		Public mColumbNumber As Integer
		Public mDataToSave As DataSet
		Public mValue As Object

		Public Sub New()
			Reset()
		End Sub

		Public Sub SetDetails(ByVal _RequestID As String, ByVal _RequestTokenID As String, ByVal _RequestType As eRequestTypes, _
							  ByVal _RequestKind As eRequestKind, ByVal _RequestPriority As ePriority, ByVal _RequestPersonality As ePersonality, _
							  ByVal _RequestClientLanguage As Lang, _TargetHouseNumber As List(Of Integer), Optional ByVal _IDRequested As Integer = -1, _
							  Optional ByVal _RowNumber As Integer = -1, Optional ByVal _ColumnNumber As Integer = -1, _
							  Optional ByVal _Data As DataSet = Nothing, Optional ByVal _Value As Object = Nothing, Optional ByVal _RequestRoomNumber As Integer = 0)

			Reset()
			mRequestID = _RequestID
			mRequestTokenID = _RequestTokenID
			mRequestType = _RequestType
			mRequestKind = _RequestKind
			mRequestPriority = _RequestPriority
			mRequestPersonality = _RequestPersonality
			mRequestClientLanguage = _RequestClientLanguage
			' Without a target list, the request targets house 1. A given list is copied with
			' AddRange, so later changes to the caller's list do not reach the request.
			If _TargetHouseNumber IsNot Nothing Then
				mTargetHouseNumber.AddRange(_TargetHouseNumber)
			Else
				mTargetHouseNumber.Add(1)
			End If
			mTargetRoomNumber = _RequestRoomNumber
			mRequestedMenuID = _IDRequested
			mRowNumber = _RowNumber
			mColumbNumber = _ColumnNumber
			If _Data IsNot Nothing Then
				' The DataSet is copied here and again in CreateRequest; the builder never holds
				' the caller's instance.
				mDataToSave = _Data.Copy
			End If
			mValue = _Value
		End Sub

		''' <summary>
		''' Defaults: no ID or token, RT_NONE, Search, Realtime, Israeli, English, an empty target
		''' list, -1 for menu, row and column, and room 0. mValue is not reset here, but SetDetails
		''' always assigns it.
		''' </summary>
		Public Sub Reset()
			mRequestID = Nothing
			mRequestTokenID = Nothing
			mRequestType = eRequestTypes.RT_NONE
			mRequestKind = eRequestKind.Search
			mRequestPriority = ePriority.Realtime
			mRequestPersonality = ePersonality.Israeli
			mRequestClientLanguage = Lang.English
			mTargetHouseNumber = Nothing
			mRequestedMenuID = -1
			mRowNumber = -1
			mColumbNumber = -1
			mDataToSave = Nothing
			If mTargetHouseNumber IsNot Nothing Then
				mTargetHouseNumber = Nothing
			End If
			mTargetHouseNumber = New List(Of Integer)
			mTargetRoomNumber = 0
		End Sub
	End Class
	''' <summary>
	''' Realtime has the lowest underlying value (0), and each step down the list adds 1.
	''' </summary>
	Friend Enum ePriority As Integer
		Realtime
		High
		Regular
		Low
	End Enum
	Friend Enum ePersonality As Integer
		Israeli
		European
	End Enum

	''' <summary>
	''' Search is 0, so it is also the kind that Reset leaves in the builder.
	''' </summary>
	Friend Enum eRequestKind As Integer
		Search
		SearchRange
		Table
		ControllerMenuLayout
		ControllersMenuLayout
		Save
		SiteControllersInfo
		StopSiren
		LockController
		UnlockController
		ControllerStatus
		SendToAll
		SystemLocked
		SystemUnLock
		Cache
		TableIgnoreCache
	End Enum

	''' <summary>
	''' All four constructors go through Init, so the request type defaults to RT_GET, the callback
	''' to Nothing and the send-to-all source to 0 when they are not given.
	''' </summary>
	Friend Class RNBLRequest

		Public Sub New(_RequestID As String, _TokenID As String, _RequestKind As eRequestKind, _RequestPriority As ePriority, _RequestPersonality As ePersonality, _RequestClientLanguage As Lang)
			Init(_RequestID, _TokenID, _RequestKind, _RequestPriority, _RequestPersonality, _RequestClientLanguage)
		End Sub
		Public Sub New(_RequestID As String, _TokenID As String, _RequestKind As eRequestKind, _RequestPriority As ePriority, _RequestPersonality As ePersonality, _RequestClientLanguage As Lang, _RequestType As eRequestTypes)
			Init(_RequestID, _TokenID, _RequestKind, _RequestPriority, _RequestPersonality, _RequestClientLanguage, _RequestType)
		End Sub
		Public Sub New(_RequestID As String, _TokenID As String, _RequestKind As eRequestKind, _RequestPriority As ePriority, _RequestPersonality As ePersonality, _RequestClientLanguage As Lang, _RequestType As eRequestTypes, _RequestCallback As Object)
			Init(_RequestID, _TokenID, _RequestKind, _RequestPriority, _RequestPersonality, _RequestClientLanguage, _RequestType, _RequestCallback)
		End Sub

		Public Sub New(_RequestID As String, _TokenID As String, _RequestKind As eRequestKind, _RequestPriority As ePriority, _RequestPersonality As ePersonality, _RequestClientLanguage As Lang, _RequestType As eRequestTypes, _RequestCallback As Object, _RequestedControllerToSendToAll As Integer)
			Init(_RequestID, _TokenID, _RequestKind, _RequestPriority, _RequestPersonality, _RequestClientLanguage, _RequestType, _RequestCallback, _RequestedControllerToSendToAll)
		End Sub

		Public Property TokenID As String
		Public Property Kind As eRequestKind
		Public Property Priority As ePriority
		Public Property Personality As ePersonality
		Public Property ClientLanguage As Lang
		Public Property Requests As List(Of RNBLRequest)
		Public Property Properties As List(Of RequestProperties)
		Public Property ID As String
		Public Property Callback As Object
		Public Property Type As eRequestTypes
		Public Property RequestedControllerToSendToAll As Integer

		Private Sub Init(ByVal RequestID As String, ByVal TokenID As String, ByVal RequestKind As eRequestKind, ByVal RequestPriority As ePriority, ByVal RequestPersonality As ePersonality, ByVal RequestClientLanguage As Lang, Optional ByVal RequestType As eRequestTypes = eRequestTypes.RT_GET, Optional ByVal RequestCallback As Object = Nothing, Optional ByVal RequestedControllerToSendToAll As Integer = 0)
			Me.TokenID = TokenID
			Type = RequestType
			ID = RequestID
			Requests = New List(Of RNBLRequest)
			Properties = New List(Of RequestProperties)
			Kind = RequestKind
			Priority = RequestPriority
			Personality = RequestPersonality
			Callback = RequestCallback
			ClientLanguage = RequestClientLanguage
			Me.RequestedControllerToSendToAll = RequestedControllerToSendToAll
		End Sub
	End Class

	Friend Class RequestProperties

		''' <summary>
		''' House 1 and room 0 are the defaults, the same fallbacks SetDetails and Reset use.
		''' </summary>
		Public Property HouseNumber As Integer = 1
		Public Property RoomNumber As Integer = 0
		Public Property RequestedMenuID As Integer = 0
		Public Property RequestedControllerCommandsID As Integer = 0
		Public Property RowNumber As Short = 0
		Public Property ColumnNumber As Short = 0
		Public Property Value As Object
		Public Property DataToTransmit As DataSet
		Public Property HousesSendResult As New Dictionary(Of Integer, Dictionary(Of eRNBLResult, String))
	End Class

#End Region

#Region "ValbeTixComparer"

	Friend Class RNBLRequestEqualityComparer
		Implements IEqualityComparer(Of RNBLRequest)
		Public Overloads Function Equals(ByVal x As RNBLRequest, _
										 ByVal y As RNBLRequest) As Boolean _
		Implements IEqualityComparer(Of RNBLRequest).Equals
			' Two requests are equal when their first properties ask for the same menu ID and they
			' share a client language. Properties must not be empty, or First throws.
			If x.Properties.First.RequestedMenuID = y.Properties.First.RequestedMenuID _
			AndAlso x.ClientLanguage = y.ClientLanguage Then
				Return True
			Else
				Return False
			End If
		End Function
		Public Overloads Function GetHashCode(ByVal obj As RNBLRequest) As Integer _
		Implements IEqualityComparer(Of RNBLRequest).GetHashCode
			' Hashing only the menu ID stays consistent with Equals, because equal requests always
			' share that ID; requests that differ only in language just share a bucket.
			Return obj.Properties.First.RequestedMenuID.GetHashCode
		End Function
	End Class
	Friend Class UserRnblRequestEqualityComparer
		Implements IEqualityComparer(Of RNBLRequest)
		Public Overloads Function Equals(ByVal x As RNBLRequest, ByVal y As RNBLRequest) As Boolean _
		Implements IEqualityComparer(Of RNBLRequest).Equals
			' Requests are equal when they share a token ID. VB string comparison treats Nothing
			' as "", so a Nothing token equals an empty one.
			If x.TokenID = y.TokenID Then
				Return True
			Else
				Return False
			End If
		End Function
		Public Overloads Function GetHashCode(ByVal obj As RNBLRequest) As Integer _
		Implements IEqualityComparer(Of RNBLRequest).GetHashCode
			' Nothing is hashed as "", which matches Equals treating Nothing and "" as the same
			' token.
			Return If(obj.TokenID, "").GetHashCode
		End Function
	End Class

#End Region

#Region "Dispose"

	' To detect redundant calls
	Private disposedValue As Boolean

	' IDisposable
	Protected Overridable Sub Dispose(ByVal disposing As Boolean)
		' Only the site is disposed, and only on an explicit Dispose; the flag then makes later
		' calls do nothing.
		If Not disposedValue Then
			If disposing Then
				DisposeObject(m_objSite)
			End If

		End If
		Me.disposedValue = True
	End Sub

	' This code added by Visual Basic to correctly implement the disposable pattern.
	Public Sub Dispose() Implements IDisposable.Dispose
		' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
		Dispose(True)
		' No finalizer work is left once Dispose has run, so the GC is told to skip finalization
		' for this object.
		GC.SuppressFinalize(Me)
	End Sub

#End Region
End Class
