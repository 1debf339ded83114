' Runs the start-up of one controller as a state machine. InitializeManager loops on
' m_enumInitControllerProcessState and calls the step method for the current state until the state
' becomes IDLE, then reports m_boolSuccessfulyLoadedController to the caller's callback.
' CreateControllerObject picks the concrete cController subclass from the device type.
' LoadControllerConfigurationProcess runs a nested loop over m_enumLoadControllerConfigState and
' hands back LOADED_CONTROLLER_SUCCEDED or FAILED_TO_LOAD_CONTROLLER to the outer loop. Progress
' goes out as CONTROLLER_SCAN_UPDATE events, and the file also answers web dashboard requests and
' holds firmware-version predicates.
Imports System.Threading
Imports Communication
Imports Irrigation
Imports Newtonsoft.Json
Imports DalnoMex
Imports SolnoLio

Partial Public Class clsControllerManager


  Implements IDisposable

#Region "Definitions"

#Region "Variables"





#End Region

#End Region

#Region "Properties"
  ''' <summary>
  ''' raised when the controller's units are changed in the configuration file
  ''' </summary>
  ''' <remarks></remarks>
  Public Event UnitsChanged As UnitsChangedEventHandler
#End Region

#Region "Functions"

  ''' <summary>
  ''' Failure step of the outer loop: it raises the failure event, clears the success flag and sets
  ''' IDLE, so InitializeManager leaves its loop and the callback receives False.
  ''' </summary>
  Private Sub FailedToLoadController()
    Try
      EventManagerObj.Raise_Event(DalnoMex.clsEventsManager.Events.FAILED_TO_LOAD_CONTROLLER, m_intControllerNumber)
      m_boolSuccessfulyLoadedController = False
      m_enumInitControllerProcessState = InitControllerProcessStates.IDLE
    Catch ex As Exception
      ' Only the controller number is logged with the exception text; no state is changed here.
      Utilities.WriteErrorToFile("clsControllerManager", "FailedToLoadController", m_intControllerNumber, 0, ex.ToString)
    End Try
  End Sub

  ''' <summary>
  ''' sends REQUEST_VERSION(DEVICE_PROTOCOLs) and set the controller's connected device
  ''' </summary>
  ''' <param name="VersionObject"></param>
  ''' <param name="Controller"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Function ReadVersionFromController(ByRef VersionObject As Object, ByVal Controller As cController) _
    As Boolean

    ' VersionObject is passed ByRef so the controller can fill it. The Boolean result is the
    ' controller's own success flag, returned unchanged.
    Return Controller.ReadVersion(VersionObject)

  End Function

  ''' <summary>
  ''' sends REQUEST_SIGN(Major and Minor version)
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub GetControllerSignature()
    'need to set the controller to busy so no communication can be made until the controller object gets its version
    If Controller.StartConfigurationLoadProcess Then
      ' The signature request is sent only when StartConfigurationLoadProcess returns True;
      ' otherwise this step only moves the state on.
      Controller.GetControllerSignature(False)
    End If

    ' The state advances to INIT_CONTROLLER whether or not the signature was requested, so the
    ' outer loop never repeats GET_SIGNATURE.
    m_enumInitControllerProcessState = InitControllerProcessStates.INIT_CONTROLLER

  End Sub


  ''' <summary>
  ''' Answers the pending m_objWEBDashboardRequest. For AC-family and Rsw2 controllers it first runs
  ''' a main screen read. It then fills the request's row and alarm list and reports through
  ''' WebDashboardCallback. The request field is cleared on every path, so each request is answered
  ''' at most once.
  ''' </summary>
  Private Sub GetControllerWebDashboard()
    Try

      Dim aMainScreenThread As clsRNBLEngine.RNBLRequest

      ' VB's Or evaluates both operands, so IsACFamily is called even when the type is Rsw2.
      If Utilities.IsACFamily(Controller.ControlType) = True Or Controller.ControlType = ControllerType.Rsw2 Then
        ' A new GUID gives each main screen request its own id. The request is realtime priority,
        ' European personality, English language, and asks for a table.
        aMainScreenThread = New clsRNBLEngine.RNBLRequest(Guid.NewGuid().ToString, "RNBL", clsRNBLEngine.eRequestKind.Table, clsRNBLEngine.ePriority.Realtime,
                                            clsRNBLEngine.ePersonality.European, Lang.ENGLISH)
        ' If the main screen read throws, the outer Catch clears the request without calling
        ' WebDashboardCallback.
        Call MainScreenThread(aMainScreenThread, False)
      End If

      ' Starts empty; FillDashboard_OverviewInfoInRow adds the controller's alarms, and the same
      ' list is passed to the callback.
      Dim AlarmList As List(Of clsAlarm) = New List(Of clsAlarm)

      Try
        ' Fills the caller's row using the caller's field list and units, so the row layout is set
        ' by the request, not by this class.
        Controller.FillDashboard_OverviewInfoInRow(m_objWEBDashboardRequest.HouseDashboardRow,
                                                   AlarmList,
                                                   m_objWEBDashboardRequest.ListStrDashboardFields,
                                                   m_objWEBDashboardRequest.DashboardUnits)

        ' The success callback identifies the controller by both number and RoomNumber.
        m_objWEBDashboardRequest.WebDashboardCallback(m_intControllerNumber, RoomNumber, m_objWEBDashboardRequest.HouseDashboardRow, AlarmList, True)

      Catch ex As Exception
        ' The log entry uses the name GetAllSiteControllersInfoForWeb, not this method's name, so
        ' search the logs under that name.
        Utilities.WriteErrorToFile("clsControllerManager", "GetAllSiteControllersInfoForWeb",
                                   m_intControllerNumber, 0, $"[WEB] Controller could not fill web dashboard due to an error: {ex.ToString}")
        ' A fill failure still answers the requester, with no row, no alarms and False.
        m_objWEBDashboardRequest.WebDashboardCallback(m_intControllerNumber, RoomNumber, Nothing, Nothing, False)
      End Try

      ' Clearing the field marks the request as served.
      m_objWEBDashboardRequest = Nothing

    Catch ex As Exception
      Utilities.WriteErrorToFile("clsControllerManager", "GetAllSiteControllersInfoForWeb", 0, 0,
                                 $"[WEB] Could not complete web apps dashboard request due to an error: {ex.ToString}")

      m_objWEBDashboardRequest = Nothing
    End Try
  End Sub


  ''' <summary>
  ''' Goes through the class's default indexed property, which looks up a table by token and table
  ''' id.
  ''' </summary>
  Friend Function GetCurrentTableObj(ByVal TokenID As String, ByVal TableID As Integer) As cTable
    Return Me(TokenID, TableID)
  End Function


#End Region

#Region "Init Functions"

  ''' <summary>
  ''' Drives initialization from INIT_OBJECTS to IDLE, writes the elapsed time to the performance
  ''' log and then calls CallBack exactly once. The callback receives the current success flag even
  ''' when an exception ended the loop.
  ''' </summary>
  Public Sub InitializeManager(ByVal CallBack As ControllerInitializeDoneCallBack, ByVal IsOfflineMode As Boolean,
                               ByVal IsSaveToOffline As Boolean, Optional ByVal ControllerInfo As cXMLController = Nothing)

    Dim InitializeStartTime = DateTime.Now
    ' Starts at 2 and is handed to GetControllerVersion in the GET_VERSION step.
    Dim VersionObject As Integer = 2

    m_enumInitControllerProcessState = InitControllerProcessStates.INIT_OBJECTS

    Try
      ' The loop ends only when a step sets IDLE; DoneLoadController and FailedToLoadController do
      ' so. A step that leaves the state unchanged runs again on the next pass.
      While Not m_enumInitControllerProcessState = InitControllerProcessStates.IDLE

        Select Case m_enumInitControllerProcessState

          Case InitControllerProcessStates.INIT_OBJECTS
            ' Announces the ANALYZE phase as in progress before any object is built.
            EventManagerObj.Raise_Event(clsEventsManager.Events.CONTROLLER_SCAN_UPDATE,
                        New clsHouseScan(m_intControllerNumber, eScanUpdateType.ANALYZE, eScanUpdateResult.IN_PROGRESS, eScanUpdateMessage.NONE,
                                         String.Empty,
                                         String.Empty))

            'Create an empty table to hold the data that will be passed to the gui
            m_dtDataForGUI = New DataTable()
            ' A fresh DataTable and DataSet are made on every initialization, so data from an
            ' earlier run is discarded.
            m_dsDataForGUI = New DataSet()

            ' Runs after the new table and set exist and before the controller object is created.
            InitializeGUIDataObject()

            ' CByte throws for controller numbers above 255; the outer Catch then logs the error
            ' and the callback receives the failure flag. The main screen grid index is always 1.
            ' CreateControllerObject chooses the next state: GET_VERSION, or
            ' FAILED_TO_LOAD_CONTROLLER.
            CreateControllerObject(CByte(m_intControllerNumber), 1, IsOfflineMode, IsSaveToOffline)

            ' ControllerInfo is optional. When present, its memory version is always copied, and
            ' the room number comes from the device address only for AlarmIOBoardBacnetServer
            ' devices.
            If ControllerInfo IsNot Nothing Then
              If ControllerInfo.DeviceModelType = DeviceModelType.AlarmIOBoardBacnetServer Then
                Controller.RoomNumber = ControllerInfo.DeviceAddress
              End If

              Controller.CtrlMemoryVersion = ControllerInfo.DeviceModelSubTypeVersion
            End If

          Case InitControllerProcessStates.GET_VERSION
            ' A generic controller skips version, signature, init, password and configuration. It
            ' reports ANALYZE as PASSED and goes straight to LOADED_CONTROLLER_SUCCEDED.
            If TypeOf Controller Is cControl_Generic Then
              'just go to fake screens as the generic control has none
              EventManagerObj.Raise_Event(clsEventsManager.Events.CONTROLLER_SCAN_UPDATE,
                          New clsHouseScan(m_intControllerNumber, eScanUpdateType.ANALYZE,
                                           eScanUpdateResult.PASSED, eScanUpdateMessage.NONE, String.Empty,
                                           String.Empty))
              m_enumInitControllerProcessState = InitControllerProcessStates.LOADED_CONTROLLER_SUCCEDED
              ' Exit Select leaves only the Select; the While checks the new state and continues.
              Exit Select
            Else
              ' Runs only for non-generic controllers, with VersionObject.
              GetControllerVersion(VersionObject)
            End If

          Case InitControllerProcessStates.GET_SIGNATURE
            GetControllerSignature()

          Case InitControllerProcessStates.INIT_CONTROLLER

            InitController(Controller)

          Case InitControllerProcessStates.VERIFY_CONTROLLER_PASSWORD
            CheckControllerPassword()

          Case InitControllerProcessStates.LOAD_CONTROLLER_CONFIGURATION
            Utilities.WriteLoggerFile("clsControllerManager", "InitializeManager", CType(m_intControllerNumber, Byte), 0, "Start LoadControllerConfigurationProcess...")
            ' showNotification is True; ReloadInitiator keeps its OTHER default, so
            ' DoneLoadControllerConfig leaves the main screen states alone.
            LoadControllerConfigurationProcess(True)

          Case InitControllerProcessStates.LOADED_CONTROLLER_SUCCEDED
            LoadControllerSucceded()

          Case InitControllerProcessStates.FAILED_TO_LOAD_CONTROLLER
            FailedToLoadController()

          Case InitControllerProcessStates.DONE
            DoneLoadController()

        End Select


      End While


      ' Reached only when the loop ends without an exception; if an exception occurs, no
      ' performance entry is written.
      Dim InitializeEndTime = DateTime.Now
      Utilities.WriteSystemLoadingActionToPerformanceLog("InitializeManager", InitializeStartTime, InitializeEndTime)

    Catch ex As Exception
      Utilities.WriteErrorToFile("clsControllerManager", "InitializeManager", CType(m_intControllerNumber, Byte), 0,
                                 "Failed to initialize controller: " & ex.ToString)
      ' An exception anywhere in the loop turns the result into failure.
      m_boolSuccessfulyLoadedController = False
    End Try

    ' The callback has its own Try, so an exception thrown by the caller's handler is logged here
    ' and not passed back out.
    Try
      CallBack(Me, m_boolSuccessfulyLoadedController)
    Catch ex As Exception
      Utilities.WriteErrorToFile("clsControllerManager", "InitializeManagerCallBack",
                                 CType(m_intControllerNumber, Byte), 0,
                                 "Failed to initialize controller: " & ex.ToString)
    End Try

  End Sub

  ''' <summary>
  ''' Success step of the outer loop. It resets the request queue's in-process flag and, for
  ''' VELVONO_NET with an AC-family or Rsw2 controller, prepares and runs the first main screen
  ''' read. It then marks success.
  ''' </summary>
  Private Sub DoneLoadController()
    Try
      RequestQueue.ResetInProcessFlag("DoneLoadController")
      ' The main screen work depends on both the interface configuration and the controller
      ' family; other combinations go straight to success.
      If m_enumInterfaceConfiguration = eInterfaceConfiguration.VELVONO_NET Then
        If Utilities.IsACFamily(Controller.ControlType) = True Or Controller.ControlType = ControllerType.Rsw2 Then
          Dim aMainScreenThread As clsRNBLEngine.RNBLRequest = New clsRNBLEngine.RNBLRequest(Guid.NewGuid().ToString, "RNBL",
                                                                 clsRNBLEngine.eRequestKind.Table, clsRNBLEngine.ePriority.Realtime,
                                                                 clsRNBLEngine.ePersonality.European, Lang.ENGLISH)

          ' Main screen data is prepared only for VELVONO_NET with an AC family or Rsw2
          ' controller. It is loaded before the request is handled and the thread started.
          LoadMainScreenData()
          Call HandleRequestForMainScreen(aMainScreenThread, True)
          Call MainScreenThread(aMainScreenThread, False)
        End If
      End If

      ' Set only when every call above completes; an exception skips it.
      m_boolSuccessfulyLoadedController = True
    Catch ex As Exception
      Utilities.WriteErrorToFile("clsControllerManager", "DoneLoadAllControllers", CType(m_intControllerNumber, Byte),
                                 0, ex.ToString)
    End Try

    ' IDLE is set outside the Try, so the outer loop stops after this step even if the main screen
    ' work threw.
    m_enumInitControllerProcessState = InitControllerProcessStates.IDLE

  End Sub

  ''' <summary>
  ''' Handles the process of loading the controller configuration
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub LoadControllerConfigurationProcess(Optional ByVal showNotification As Boolean = False, _
                                Optional ByVal ReloadInitiator As eReloadInitiator = eReloadInitiator.OTHER)
    ' Runs the nested configuration loop. Each step returns or sets the next value of
    ' m_enumLoadControllerConfigState, and DoneLoadControllerConfig ends the loop by setting NONE.
    ' Each failing step sets the outer failure state and leaves the loop with Exit While.
    Utilities.WriteLoggerFile("clsControllerManager", "LoadControllerConfigurationProcess", CType(m_intControllerNumber, Byte), 0, "Start loading the controller's configuration...")
    EventManagerObj.Raise_Event(clsEventsManager.Events.CONTROLLER_SCAN_UPDATE, New clsHouseScan(m_intControllerNumber, eScanUpdateType.LOAD_CONTROLLER_CONFIG, eScanUpdateResult.IN_PROGRESS, eScanUpdateMessage.NONE, String.Empty))
    Try
      ' The same StartConfigurationLoadProcess check as in GetControllerSignature chooses the
      ' starting point. True starts a full load at LOAD_SYSTEM_CONFIG. False skips system config,
      ' group definitions and the device map and starts at install data.
      If Controller.StartConfigurationLoadProcess Then
        m_enumLoadControllerConfigState = LoadControllerConfigurationStates.LOAD_SYSTEM_CONFIG
      Else
        m_enumLoadControllerConfigState = LoadControllerConfigurationStates.LOAD_CONTROLLER_NEW_INSTALL_DATA
      End If

      ' Runs until the state is NONE. A failed step leaves with Exit While instead, so the inner
      ' state stays at the step that failed.
      While LoadControllerConfigProcessInProcess()

        Select Case m_enumLoadControllerConfigState

          Case LoadControllerConfigurationStates.LOAD_SYSTEM_CONFIG
            ' On failure the event is raised, the outer state becomes FAILED_TO_LOAD_CONTROLLER
            ' and the loop is left. On success LoadSystemConfig has already set the next step.
            If Not LoadSystemConfig Then
              EventManagerObj.Raise_Event(clsEventsManager.Events.CONTROLLER_SCAN_UPDATE, New clsHouseScan(m_intControllerNumber, eScanUpdateType.LOAD_CONTROLLER_CONFIG, eScanUpdateResult.FAILED, eScanUpdateMessage.NONE, String.Empty))
              m_enumInitControllerProcessState = InitControllerProcessStates.FAILED_TO_LOAD_CONTROLLER
              Exit While
            End If

          Case LoadControllerConfigurationStates.LOAD_DEVICES_GROUP_DEFINITION
            ' Same failure handling as the system config step. On success the next step is
            ' LOAD_DEVICES_MAP.
            If Not LoadDevicesGroupDefinition() Then
              EventManagerObj.Raise_Event(clsEventsManager.Events.CONTROLLER_SCAN_UPDATE, New clsHouseScan(m_intControllerNumber, eScanUpdateType.LOAD_CONTROLLER_CONFIG, eScanUpdateResult.FAILED, eScanUpdateMessage.NONE, String.Empty))
              m_enumInitControllerProcessState = InitControllerProcessStates.FAILED_TO_LOAD_CONTROLLER
              Exit While
            End If

          Case LoadControllerConfigurationStates.LOAD_DEVICES_MAP
            ' Same failure handling. On success the next step is install data.
            If Not LoadDevicesMap() Then
              EventManagerObj.Raise_Event(clsEventsManager.Events.CONTROLLER_SCAN_UPDATE, New clsHouseScan(m_intControllerNumber, eScanUpdateType.LOAD_CONTROLLER_CONFIG, eScanUpdateResult.FAILED, eScanUpdateMessage.NONE, String.Empty))
              m_enumInitControllerProcessState = InitControllerProcessStates.FAILED_TO_LOAD_CONTROLLER
              Exit While
            End If

          Case LoadControllerConfigurationStates.LOAD_CONTROLLER_NEW_INSTALL_DATA
            ' Has no return value. An exception from it reaches the Catch below and becomes a
            ' failure.
            LoadControllerInstallData()

          Case LoadControllerConfigurationStates.DONE_SUCCESSFULLY
            ' Picks the outer state from the controller's overall result and sets the inner state
            ' to NONE, which ends this loop.
            DoneLoadControllerConfig(ReloadInitiator)
        End Select

        ' Yields the thread for about a millisecond between steps.
        Thread.Sleep(1)
      End While
    Catch ex As Exception
      ' Any exception in the loop becomes an outer failure with a FAILED scan event. Only
      ' ex.Message is logged, not the stack trace.
      m_enumInitControllerProcessState = InitControllerProcessStates.FAILED_TO_LOAD_CONTROLLER
      EventManagerObj.Raise_Event(clsEventsManager.Events.CONTROLLER_SCAN_UPDATE, New clsHouseScan(m_intControllerNumber, eScanUpdateType.LOAD_CONTROLLER_CONFIG, eScanUpdateResult.FAILED, eScanUpdateMessage.NONE, String.Empty))
      Utilities.WriteErrorToFile("clsControllerManager", "LoadControllerConfigurationProcess", CType(m_intControllerNumber, Byte), 0, ex.Message)
    End Try
    ' Runs after every path, failures included. The last arguments tie output to the
    ' LogScanProcess debug setting.
    Utilities.WriteLoggerFile("clsControllerManager", "LoadControllerConfigurationProcess", CType(m_intControllerNumber, Byte), 0, "Done loading the controller configuration successful!", 0, config_set.DebugSet.LogScanProcess)
  End Sub

  ''' <summary>
  ''' On success it advances the inner state to LOAD_DEVICES_MAP and returns True. On failure it
  ''' logs, leaves the state unchanged and returns False for the caller to handle.
  ''' </summary>
  Public Function LoadDevicesGroupDefinition() As Boolean
    Utilities.WriteLoggerFile("clsControllerManager", "LoadDevicesGroupDefinition", CType(m_intControllerNumber, Byte), 0, "Loading controller's Devices Group Definitions...", 0, config_set.DebugSet.LogScanProcess, True, "", False, False)
    If Controller.LoadDevicesGroupDefinition() = False Then
      Utilities.WriteErrorToFile("clsControllerManager", "LoadDevicesGroupDefinition", CType(m_intControllerNumber, Byte), 0, "LoadDevicesGroupDefinition return false")
      Return False
    End If

    m_enumLoadControllerConfigState = LoadControllerConfigurationStates.LOAD_DEVICES_MAP
    Return True
  End Function

  ''' <summary>
  ''' Loads the hardware map, then normally goes on to group definitions. When m_boolReloadConfig is
  ''' True, group definitions are skipped: SYSTEM_CONFIG then DEVICES_MAP.
  ''' </summary>
  Public Function LoadSystemConfig() As Boolean
    Utilities.WriteLoggerFile("clsControllerManager", "LoadSystemConfig", CType(m_intControllerNumber, Byte), 0, "Loading controller's System Config Data...", 0, True, True, "", False, False)
    If Controller.LoadControllerHardwareMap = False Then
      Utilities.WriteErrorToFile("clsControllerManager", "LoadSystemConfig", CType(m_intControllerNumber, Byte), 0, "LoadControllerHardwareMap return false")
      Return False
    End If

    m_enumLoadControllerConfigState = LoadControllerConfigurationStates.LOAD_DEVICES_GROUP_DEFINITION

    ' Overrides the assignment just above, so the order of these two steps matters.
    If m_boolReloadConfig = True Then
      m_enumLoadControllerConfigState = LoadControllerConfigurationStates.LOAD_DEVICES_MAP
    End If

    Return True
  End Function

  ''' <summary>
  ''' Loads the IO map and advances to install data only on success. On failure it returns False
  ''' with the state unchanged.
  ''' </summary>
  Public Function LoadDevicesMap() As Boolean
    Utilities.WriteLoggerFile("clsControllerManager", "LoadDeviceMap", CType(m_intControllerNumber, Byte), 0, "Loading controller's Device Map...")
    If Controller.LoadIOMap = False Then
      Utilities.WriteErrorToFile("clsControllerManager", "LoadDevicesMap", CType(m_intControllerNumber, Byte), 0, "LoadIOMap return false")
      Return False
    End If

    m_enumLoadControllerConfigState = LoadControllerConfigurationStates.LOAD_CONTROLLER_NEW_INSTALL_DATA
    Return True
  End Function

  ''' <summary>
  ''' False only for NONE; every other state, including DONE_SUCCESSFULLY, keeps the loop running.
  ''' </summary>
  Private Function LoadControllerConfigProcessInProcess() As Boolean
    If m_enumLoadControllerConfigState = LoadControllerConfigurationStates.NONE Then
      Return False
    End If
    Return True
  End Function

  ''' <summary>
  ''' Prepares units and table preferences, then runs a single receive. If that changes the
  ''' controller's units, it raises UnitsChanged. On success the inner state becomes
  ''' DONE_SUCCESSFULLY.
  ''' </summary>
  Private Sub LoadControllerInstallData()
    Try
      ' Default units are set only for VELVONO_NET.
      If m_enumInterfaceConfiguration = eInterfaceConfiguration.VELVONO_NET Then
        ' Default units are set only for VELVONO_NET, and before ReceiveOnce, so data read
        ' afterwards can change them.
        Controller.SetDefaultUnits()
      End If

      Controller.InitiateTablePreferences()
      ' Runs after InitiateTablePreferences, and its data is what IsUnitsChanged is checked
      ' against.
      Controller.ReceiveOnce()

      If Controller.IsUnitsChanged Then
        ' Listeners receive a clsUnits copy built from the controller's cUnits, not the
        ' controller's own object.
        RaiseEvent UnitsChanged(Me.ControllerNumber, RoomNumber, InitUnitConverterSettingsObject(Controller.Units))
      End If

    Catch ex As Exception
      ' The log entry uses the name GetReconnectedControllerReceiveOnceData, not this method's
      ' name.
      Utilities.WriteErrorToFile("clsControllerManager", "GetReconnectedControllerReceiveOnceData", CType(m_intControllerNumber, Byte), 0,
                                 ex.ToString)
      ' Rethrows to LoadControllerConfigurationProcess, whose Catch marks the load as failed. The
      ' state below is then not advanced.
      Throw ex
    End Try

    ' Reached only when no exception occurred.
    m_enumLoadControllerConfigState = LoadControllerConfigurationStates.DONE_SUCCESSFULLY

  End Sub

  ''' <summary>
  ''' Creates a unit object from the settings in the clsUnits
  ''' </summary>
  ''' <param name="Units">Hold the units coming from the controllers ini file</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Function InitUnitConverterSettingsObject(ByVal Units As cUnits) As clsUnits

    ' Copies seven unit settings one by one. The source's VolumeUnit goes into VolumeFluidUnits;
    ' all other names match.
    Dim SettingsObj As New clsUnits()

    SettingsObj.LengthUnit = Units.LengthUnit
    SettingsObj.CapacityUnit = Units.CapacityUnit
    SettingsObj.PressureUnit = Units.PressureUnit
    SettingsObj.SpeedUnit = Units.SpeedUnit
    SettingsObj.TemperatureUnit = Units.TemperatureUnit
    SettingsObj.WeightUnit = Units.WeightUnit
    SettingsObj.VolumeFluidUnits = Units.VolumeUnit

    Return SettingsObj

  End Function

  ''' <summary>
  ''' Ends the nested loop and sets the outer state from Controller.LoadConfigProcessSucceded. When
  ''' the reload came from a main screen process that had already finished, that process is sent
  ''' back to CHECK_IN_SYNC_ACTIONS.
  ''' </summary>
  Private Sub DoneLoadControllerConfig(ByVal ReloadInitiator As eReloadInitiator)

    ' OTHER leaves the main screen processes untouched. MAIN_SCREEN checks the full main screen
    ' read, and any other initiator checks the fast one.
    If ReloadInitiator <> eReloadInitiator.OTHER Then
      If ReloadInitiator = eReloadInitiator.MAIN_SCREEN Then
        ' Example: initiator MAIN_SCREEN with the main screen state at DONE_SUCCESSFULLY sends
        ' that state to CHECK_IN_SYNC_ACTIONS. The fast main screen state is left alone.
        If m_enumMainScreenProcessState = MainScreenTableReadProcessStates.DONE_SUCCESSFULLY Then
          'Meanwhile the controller went off line and then on line
          m_enumLoadControllerConfigState = LoadControllerConfigurationStates.NONE
          m_enumMainScreenProcessState = MainScreenTableReadProcessStates.CHECK_IN_SYNC_ACTIONS
        End If

      Else

        ' Reached for any initiator other than OTHER and MAIN_SCREEN; only the fast main screen
        ' state is checked.
        If m_enumFastMainScreenProcessState = FastMainScreenTableReadProcessStates.DONE_SUCCESSFULLY Then
          'Meanwhile the controller went off line and then on line
          m_enumLoadControllerConfigState = LoadControllerConfigurationStates.NONE
          m_enumFastMainScreenProcessState = FastMainScreenTableReadProcessStates.CHECK_IN_SYNC_ACTIONS
        End If
      End If

    End If

    ' The main screen data holder is created only on success, before the outer state moves to
    ' LOADED_CONTROLLER_SUCCEDED.
    If Controller.LoadConfigProcessSucceded Then
      Controller.CreateMainScreenDataHolder()
      m_enumInitControllerProcessState = InitControllerProcessStates.LOADED_CONTROLLER_SUCCEDED
      Utilities.WriteLoggerFile("clsControllerManager", "DoneLoadControllerConfig", CType(m_intControllerNumber, Byte), 0, "Done loading controller's configuration successfully!")
    Else
      m_enumInitControllerProcessState = InitControllerProcessStates.FAILED_TO_LOAD_CONTROLLER
      ' This failure carries the LOADING_CONTROLLERS_CONFIG_FAILED_ON_DONE message, unlike the
      ' step failures, which carry NONE.
      EventManagerObj.Raise_Event(clsEventsManager.Events.CONTROLLER_SCAN_UPDATE, New clsHouseScan(m_intControllerNumber, eScanUpdateType.LOAD_CONTROLLER_CONFIG, eScanUpdateResult.FAILED, eScanUpdateMessage.LOADING_CONTROLLERS_CONFIG_FAILED_ON_DONE, String.Empty))
      Utilities.WriteErrorToFile("clsControllerManager", "DoneLoadControllerConfig", CType(m_intControllerNumber, Byte), 0, "Failed loading controller's configuration.", 0, True)
    End If

    ' Set on every path, so the loop in LoadControllerConfigurationProcess always ends after this
    ' call.
    m_enumLoadControllerConfigState = LoadControllerConfigurationStates.NONE

  End Sub

  ''' <summary>
  ''' This function will create the relevant controller
  ''' </summary>
  ''' <param name="control_num"></param>
  ''' <remarks></remarks>
  Protected Sub CreateControllerObject(ByVal control_num As Byte, ByVal IndexInMainScreen As Byte, ByVal _
                                         IsOfflineMode As Boolean, ByVal IsSaveToOffline As Boolean)

    ' Chooses the controller class from m_structDeviceProtocolInfo.DeviceType. It copies the
    ' protocol details onto the new object, stores it in Controller, applies the work mode and
    ' advances to GET_VERSION. A type not listed below leaves the object Nothing and sends the
    ' outer loop to FAILED_TO_LOAD_CONTROLLER.
    Dim _Controller As cController = Nothing

    Select Case m_structDeviceProtocolInfo.DeviceType

      Case ControllerType.PLATINUM_PRO
        _Controller = New cControl_PlatinumPro(m_objCommunication.MessageAssembly)

      ' The range matches every ControllerType value whose number lies between the two bounds,
      ' inclusive. All of them share the PlatinumPro class.
      Case ControllerType.PlatinumLite1000 To ControllerType.PlatinumLite1021
        _Controller = New cControl_PlatinumPro(m_objCommunication.MessageAssembly)

      Case ControllerType.AC2000_BROILER, ControllerType.Rsw3, ControllerType.Poultry5CBC, ControllerType.BroilerOnePhase, ControllerType.PlatinumLayersSure
        _Controller = New cControl_AC2000Broiler(m_objCommunication.MessageAssembly)

      Case ControllerType.AC2000BreederOne, ControllerType.AC2000_BREEDER
        _Controller = New cControl_AC2000Breeder(m_objCommunication.MessageAssembly)

      Case ControllerType.Rsw2
        _Controller = New cControl_Rsw2(m_objCommunication.MessageAssembly)

      Case ControllerType.SMART
        _Controller = New cControl_Smart(m_objCommunication.MessageAssembly)

      Case ControllerType.DESIGN_CONTROLLER
        ' The designer controller is the only case built without the communication
        ' MessageAssembly.
        _Controller = New cControl_Designer

      Case ControllerType.ControllerDDC, ControllerType.AlarmIO
        ' Both types get cControl_Generic, which InitializeManager sends straight to success.
        _Controller = New cControl_Generic(m_objCommunication.MessageAssembly)

      Case ControllerType.Element
        _Controller = New cControl_Element(m_objCommunication.MessageAssembly)
      Case ControllerType.IRRIGATION
        _Controller = New cControl_Irrigation(m_objCommunication.MessageAssembly)
      Case ControllerType.NON_CONNECTED
        ' NON_CONNECTED gets an EmptyController, so it still counts as created.
        _Controller = New EmptyController

    End Select

    'Make sure that the controller was created
    If _Controller Is Nothing Then
      ' Reached for any device type not matched above.
      Utilities.WriteErrorToFile("clsControllerManager", "CreateControllerObject", _
      control_num, 0, _
      String.Format("Couldn't make a new instance of controller type '{0}'.", [Enum].Parse(GetType(ControllerType), m_structDeviceProtocolInfo.DeviceType)))
      ' The failure state makes the next loop pass run FailedToLoadController; Exit Sub then skips
      ' all setup below.
      m_enumInitControllerProcessState = InitControllerProcessStates.FAILED_TO_LOAD_CONTROLLER
      EventManagerObj.Raise_Event(clsEventsManager.Events.CONTROLLER_SCAN_UPDATE, New clsHouseScan(m_intControllerNumber, eScanUpdateType.ANALYZE, eScanUpdateResult.NOT_SUPPORTED, eScanUpdateMessage.CONTROLLER_OF_TYPE_IS_NOT_SUPPORTED, String.Empty, String.Format("{0}", [Enum].Parse(GetType(ControllerType), m_structDeviceProtocolInfo.DeviceType))))
      Exit Sub
    End If

    ' Identity and protocol fields are set on the new object before it is published through
    ' Controller.
    _Controller.ColumnIndexInMainScreenGrid = IndexInMainScreen

    _Controller.ControlNumber = control_num
    _Controller.ControlType = m_structDeviceProtocolInfo.DeviceType
    _Controller.ProtocolVersion = m_structDeviceProtocolInfo.ProtocolVersion
    _Controller.IsBigEndian = m_structDeviceProtocolInfo.IsBigEndian

    ' Controller is assigned before SetWorkMode, so the work mode is applied to the instance
    ' already stored.
    Controller = _Controller

    'Set Controller work mode
    _Controller.SetWorkMode(IsOfflineMode, IsSaveToOffline)
    ' Set only on the success path.
    m_enumInitControllerProcessState = InitControllerProcessStates.GET_VERSION

  End Sub

  ''' <summary>
  ''' True when the major version is at most 3 and the minor is 0 or 23. Examples: 3.00 and 2.23
  ''' give True; 3.05 and 4.00 give False.
  ''' </summary>
  Private Function ControllerIsPlatinum3_00AndDown(ByVal control As cController) As Boolean

    Select Case control.CtrlVerMajor
      Case Is <= 3
        Select Case control.CtrlVerMinor
          Case 00, Is = 23
            Return True
          Case Else
            Return False
        End Select
      Case Else
        Return False
    End Select

  End Function

  ''' <summary>
  ''' True when the major version is at least 3 and the minor is 3 or 4; the minor is tested twice,
  ''' once for at least 3 and once for below 5. Examples: 4.03 and 3.04 give True; 4.05 and 4.02
  ''' give False.
  ''' </summary>
  Private Function ControllerIsPlatinum4_03(ByVal control As cController) As Boolean

    Select Case control.CtrlVerMajor
      Case Is >= 3
        Select Case control.CtrlVerMinor
          Case Is >= 3
            Select Case control.CtrlVerMinor
              Case Is < 5
                Return True
              Case Else
                Return False
            End Select
          Case Else
            Return False
        End Select
      Case Else
        Return False
    End Select

  End Function

  ''' <summary>
  ''' True when the major version is at least 3 and the minor is exactly 5. For example 4.05 gives
  ''' True and 4.06 gives False.
  ''' </summary>
  Private Function ControllerIsPlatinum4_05(ByVal control As cController) As Boolean

    Select Case control.CtrlVerMajor
      Case Is >= 3
        Select Case control.CtrlVerMinor
          Case Is = 5
            Return True
          Case Else
            Return False
        End Select
      Case Else
        Return False
    End Select

  End Function

  ''' <summary>
  ''' True when the major version is at least 3 and the minor is exactly 8. For example 2.08 gives
  ''' False because of the major check.
  ''' </summary>
  Private Function ControllerIsPlatinum4_08(ByVal control As cController) As Boolean

    Select Case control.CtrlVerMajor
      Case Is >= 3
        Select Case control.CtrlVerMinor
          Case Is = 8
            Return True
          Case Else
            Return False
        End Select
      Case Else
        Return False
    End Select

  End Function

  ''' <summary>
  ''' True when the major version is at least 3 and the minor is 9 or more. For example 4.09 and
  ''' 5.12 give True; 4.08 gives False.
  ''' </summary>
  Private Function ControllerIsPlatinum4_09(ByVal control As cController) As Boolean

    Select Case control.CtrlVerMajor
      Case Is >= 3
        Select Case control.CtrlVerMinor
          Case Is >= 9
            Return True
          Case Else
            Return False
        End Select
      Case Else
        Return False
    End Select

  End Function

  ''' <summary>
  ''' True only for the PlatinumLayers type with a major version of 5 or more; the minor version is
  ''' read but never changes the result. For example 5.00 gives True and 4.99 gives False.
  ''' </summary>
  Private Function ControllerIsPlatinumLayers(ByVal control As cController) As Boolean

    If control.ControlType = ControllerType.PlatinumLayers Then

      Select Case control.CtrlVerMajor
        Case Is >= 5
          Select Case control.CtrlVerMinor
            Case Else
              Return True
          End Select
        Case Else
          Return False
      End Select
    End If

    Return False

  End Function

#End Region

End Class
