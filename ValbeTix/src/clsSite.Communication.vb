' Builds the site's communication manager, opens and closes its connections, and runs the
' controller search at startup. CreateCommunicationLayer maps the GUI communication type to a
' protocol. It passes the connection callbacks, the event manager, the protocol folders and a
' delay taken from m_arrayIntDefaultTransporterDelayTime, which ResetTransporterDeviceDelayTime
' fills. EstablishConnection connects either that manager or a separate test manager, and the
' completion, shutdown and disconnection handlers turn results into shared flags such as
' m_boolConnectionShutdown and m_boolCommunicationTestInProcess. StartSearchControllerInSite
' starts a thread that either runs a polling state machine or walks the controllers a multi-port
' connection reports. Each found controller gets a manager and a loader task stored in
' m_listControllersLoading.
Imports System.Collections.Concurrent
Imports System.IO.Ports
Imports System.Threading
Imports System.Threading.Tasks
Imports Communication
Imports Communication.BaseTransport
Imports Communication.Protocols
Imports DalnoMex.RNBL_ERRORS_CODES
Imports DalnoMex
Imports DalnoMex.Utilities

Partial Friend Class clsSite
    Implements IDisposable

#Region "Declarations."
#End Region

    ''' <summary>
    ''' Rebuilds the main manager from the current configuration and leaves m_objCommunication
    ''' pointing at the new one. The field is cleared before the constructor runs, so if the
    ''' constructor throws, the exception is only logged and the field stays Nothing.
    ''' </summary>
    Private Sub CreateCommunicationLayer()

        Dim CreationError As Communication.CommunicationErrorCodes = Nothing
        Try
            Dim CurrentPortStatus = CommunicationPortStatus()
            ' An open port is closed while the old manager is still referenced, because the next
            ' step drops that manager.
            If CurrentPortStatus = Port_Status.PORT_OPEN Then
                CloseCommunicationPort()
            End If

            m_objCommunication = Nothing
            Dim CurrentCommProtocol As Communication.Protocols = Communication.Protocols.NOT_DEFINED
            Select Case m_objGUIConfig.CommunicationType
                Case eCommType.DirectCommunicationMultiCom
                    CurrentCommProtocol = Communication.Protocols.IDEA
                Case eCommType.DirectCommunicationRNP
                    CurrentCommProtocol = Communication.Protocols.RNP
                Case eCommType.MultiComPortXML
                    CurrentCommProtocol = Communication.Protocols.MULTICOMPORT
                ' notDefine and any other unlisted type get IDEA, the same protocol as
                ' DirectCommunicationMultiCom.
                Case Else
                    CurrentCommProtocol = Communication.Protocols.IDEA
            End Select


            ' The delay is picked by the connection type's numeric value from the list built in
            ' ResetTransporterDeviceDelayTime: 1 gives LocalDeviceDelayTime, 2
            ' ModemDeviceDelayTime, 3 InternetDeviceDelayTime and 0 gives 0.
            m_objCommunication = New CommunicationManager(CurrentCommProtocol,
                                                          config_set.comm_set.conn_type,
                                                          m_arrayIntDefaultTransporterDelayTime(config_set.comm_set.conn_type),
                                                          m_actionConnectionComplete,
                                                          m_actionConnectionShutdown,
                                                          m_actionDisconnectionComplete,
                                                          EventManagerObj,
                                                          modConsts.LogsFolder,
                                                          modConsts.ProtocolInboxFolder,
                                                          modConsts.ProtocolOutboxFolder,
                                                          modConsts.ProtocolCompleteFolder,
                                                          modConsts.ProtocolErrorFolder,
                                                          CreationError, Nothing,
                                                          config_set.comm_set.block_size,
                                                          90000,
                                                          config_set.comm_set.port_name,
                                                          config_set.comm_set.baud_rate, Handshake.None,
                                                          "",
                                                          1024,
                                                          "",
                                                          "",
                                                          "",
                                                          -1,
                                                          IsTouch
                                                          )
        Catch ex As Exception
            Utilities.WriteErrorToFile("clsSite", "CreateCommunicationLayer", 0, 0, ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Reports DISCONNECTED when no manager exists yet, so it can be called before
    ''' CreateCommunicationLayer. Otherwise it converts the manager's status to Connection_Status by
    ''' numeric value.
    ''' </summary>
    Private Function CommuniationStatus() As Connection_Status
        If m_objCommunication Is Nothing Then
            Return Connection_Status.DISCONNECTED
        Else
            Return CType(m_objCommunication.ConnectionStatus, Connection_Status)
        End If

    End Function

    ''' <summary>
    ''' Only the CONNECTED state gives True; every other state, including a missing manager, gives
    ''' False.
    ''' </summary>
    Private Function CommunicationStatusIsConnect() As Boolean
        If CommuniationStatus() = Connection_Status.CONNECTED Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Starts a connection on the main manager with the given parameters, or hands the whole
    ''' request to SetConnectionForTest when IsTestCommunication is True.
    ''' </summary>
    Private Sub EstablishConnection(Optional RemoteModemPhoneNumber As String = "", Optional PortName As String = "",
                                    Optional BaudRate As Integer = Nothing, Optional _IChipSerialNumber As String = "",
                                    Optional _AccountName As String = "", Optional _AccountPassword As String = "",
                                    Optional _ServerURL As String = "", Optional _FarmName As String = "",
                                    Optional IsTestCommunication As Boolean = False,
                                    Optional _ServerAccessPortNumber As Integer = -1)

        ''Handle Routines that we don'r want to perform in test procedure

        m_boolCommunicationTestInProcess = IsTestCommunication
        ' The flag set just above also makes HandleConnectionProccessComplete return early, so a
        ' test connection never reaches the connect-result callback of the main site.
        If m_boolCommunicationTestInProcess = True Then
            SetConnectionForTest()
            Exit Sub
        End If

        ' If CreateCommunicationLayer has not produced a manager, a parameterless one is created
        ' so that ConnectionType and Connect below have an object to act on.
        If m_objCommunication Is Nothing Then m_objCommunication = New CommunicationManager()

        ''Get connection parameters
        If BaudRate = Nothing And config_set.comm_set.baud_rate <> Nothing Then
            ' Nothing for an Integer is 0, so an omitted or zero BaudRate takes the configured
            ' rate. If that is also 0, the ElseIf falls back to 9600. For example, BaudRate 0 with
            ' a configured 19200 gives 19200.
            BaudRate = config_set.comm_set.baud_rate
        ElseIf BaudRate = Nothing Then
            BaudRate = 9600
        End If

        ' Every connection parameter is written to the log as given except the account password,
        ' which is masked as ***.
        WriteLoggerFile("clsSite", "EstablishConnection", 0, 0, "Start " & _
                        m_objCommunication.ConnectionType.ToString() & " Connection: [PortName:" & PortName & "][BaudRate:" & BaudRate & "][PhoneNumber:" & RemoteModemPhoneNumber & "][IChipSerialNumber:" & _IChipSerialNumber & "][InternetAccountName:" & _AccountName & "][_InternetAccountPassword:***][_ServerURL:" & _ServerURL & "][_ServerAccessPortNumber:" & _ServerAccessPortNumber & "]", 0, True, True, "", False, True, "", False)
        m_objCommunication.Connect(90000, PortName, BaudRate, Handshake.None, RemoteModemPhoneNumber, _IChipSerialNumber, 1024, _AccountName, _AccountPassword, _ServerURL, "", _ServerAccessPortNumber, IsTouch)

    End Sub

    ''' <summary>
    ''' Creates the test manager only on first use, as RNP over the computer serial port, with
    ''' Nothing in the three callback positions where the main manager gets its actions. Later calls
    ''' reuse it and reconnect with the configured port and baud rate.
    ''' </summary>
    Private Sub SetConnectionForTest()

        If m_objTestCommunication Is Nothing Then
            m_objTestCommunication = New CommunicationManager(Protocols.RNP, TransportersType.COMPUTER_SERIAL_PORT,
                                                              m_arrayIntDefaultTransporterDelayTime(TransportersType.COMPUTER_SERIAL_PORT),
                                                              Nothing, Nothing, Nothing,
                                                              EventManagerObj, modConsts.LogsFolder, modConsts.ProtocolInboxFolder,
                                                              modConsts.ProtocolOutboxFolder, modConsts.ProtocolCompleteFolder,
                                                              modConsts.ProtocolErrorFolder,
                                                              Nothing, Nothing, 255, 90000, config_set.comm_set.port_name,
                                                              config_set.comm_set.baud_rate, Handshake.None,
                                                              "",
                                                              1024,
                                                              "",
                                                              "",
                                                              "",
                                                              -1,
                                                              IsTouch
                                                              )
        End If
        ' The final argument is False here, where EstablishConnection passes IsTouch.
        m_objTestCommunication.Connect(90000, config_set.comm_set.port_name, config_set.comm_set.baud_rate, Handshake.None, "", "", 1024, "", "", "", "", -1, False)
    End Sub

    ''' <summary>
    ''' Expects m_objCommunication to exist; the log call carries no message text.
    ''' </summary>
    Private Sub DisconnectConnection()
        WriteLoggerFile("clsSite", "DisconnectConnection", 0, 0, "", 0, True, False, "", False, False, "", False)
        m_objCommunication.Disconnect()
    End Sub

    ''' <summary>
    ''' With FromCommunicationTest True, only the test manager's port is closed and the test flag is
    ''' cleared, so HandleConnectionProccessComplete handles main-connection results again. The main
    ''' port is then left untouched.
    ''' </summary>
    Private Sub CloseCommunicationPort(Optional FromCommunicationTest As Boolean = False)
        If FromCommunicationTest Then
            'Closes Communication Test.
            If m_objTestCommunication IsNot Nothing Then m_objTestCommunication.CloseCommunicationPort()
            m_boolCommunicationTestInProcess = False
            Exit Sub
        End If
        m_objCommunication.CloseCommunicationPort()
    End Sub

    ''' <summary>
    ''' Converts the manager's port status to Port_Status by numeric value.
    ''' </summary>
    Private Function CommunicationPortStatus(Optional PortName As String = "") As Port_Status
        Return CType(m_objCommunication.PortStatus(PortName), Port_Status)
    End Function

    ''' <summary>
    ''' Turns a connect result into a call on m_objConnectResultCallback with the result, an error
    ''' description and a GUI error code. When the manager reports no error, the description stays
    ''' empty and the code stays ErrNONE.
    ''' </summary>
    Private Sub HandleConnectionProccessComplete(ConnectResult As Boolean)
        Dim ErrDesc As String = String.Empty
        Dim GuiErrorCode As eSystemError = eSystemError.ErrNONE

        ''Handle Routines that we don'r want to perform in test procedure
        If m_boolCommunicationTestInProcess = True Or m_boolApplicationEndRequest = True Then
            Exit Sub
        End If


        WriteLoggerFile("clsSite", "HandleConnectionProccessComplete", 0, 0, "Complete Connect to " & _
                        config_set.comm_set.conn_type.ToString & " with " & ConnectResult.ToString, 0, True, True, "", False, True, "", False)
        WriteLoggerFile("clsSite", "HandleConnectionProccessComplete", 0, 0, "MetadataFolder: " & modConsts.MetadataFolder, 0, True, True, "", False, True, "", False)

        If m_objCommunication.CommunicationError.ErrorCode <> CommunicationErrorCodes.NONE Then
            ' The communication error code is converted to eSystemError by its numeric value, not
            ' by name.
            GuiErrorCode = CType(m_objCommunication.CommunicationError.ErrorCode, eSystemError)
            ' Builds a language key, a "||" separator and the quoted port. For an error code named
            ' E on port COM3 this gives LangKey_CommunicationError_E||'COM3' with a trailing
            ' space.
            ErrDesc = String.Format("LangKey_CommunicationError_{0}{1}'{2}' ", m_objCommunication.CommunicationError.ErrorCode.ToString(), "||", config_set.comm_set.port_name)

        End If

        ' Nothing is reported when no callback has been registered.
        If m_objConnectResultCallback IsNot Nothing Then m_objConnectResultCallback(ConnectResult, ErrDesc, GuiErrorCode)
    End Sub

    ''' <summary>
    ''' Reacts to a finished disconnection in a fixed order. It resets the site state, applies a
    ''' pending connection-type change, stops the command watchdog, cancels main-screen work and
    ''' raises CancelSiteCommandsRequests.
    ''' </summary>
    Private Sub HandleDisconnectionProccessComplete(DisconnectDevice As Boolean)

        WriteLoggerFile("clsSite", "HandleDisconnectionProccessComplete", 0, 0, "Disconnect From " & m_objCommunication.ConnectionType.ToString() _
                        & " result: " & DisconnectDevice.ToString(), 0, True, True, "", False, True, "", False)

        ' Runs while m_boolCommunicationDeviceChanged may still be True, so a disconnection caused
        ' by a device change does not set m_boolConnectionShutdown. The flag is cleared only
        ' afterwards.
        ActivateDisconnectionProcess(Nothing)
        If m_boolCommunicationDeviceChanged = True Then
            m_boolCommunicationDeviceChanged = False
            ' The configured connection type is applied to the manager only after the old
            ' connection is gone.
            m_objCommunication.ConnectionType = config_set.comm_set.conn_type
        End If

        WriteLoggerFile("clsSite", "HandleDisconnectionProccessComplete", 0, 0, "Before StopCommandsRequestsWatchDog", 0, True, False, "", False, False, "", False)

        StopCommandsRequestsWatchDog()

        WriteLoggerFile("clsSite", "HandleDisconnectionProccessComplete", 0, 0, "Before CancelControllersMainScreensProcesses", 0, True, False, "", False, False, "", False)

        CancelControllersMainScreensProcesses()

        EventManagerObj.Raise_Event(clsEventsManager.Events.CancelSiteCommandsRequests, Nothing)

    End Sub

    Private Sub StopCommandsRequestsWatchDog()
        ' Does nothing when the watchdog timer has not been created.
        m_objCommandsRequestsWatchDogTimer?.Stop()

    End Sub

    ''' <summary>
    ''' Returns at once after disposal. Any exception from Cancel is caught and logged with its
    ''' message only, so the disconnection handler goes on to raise its cancel event.
    ''' </summary>
    Private Sub CancelControllersMainScreensProcesses()
        If m_disposed = True Then Exit Sub
        Try

            WriteLoggerFile("clsSite", "CancelControllersMainScreensProcesses", 0, 0, "m_objMainScreenRequestsManagerToken.Cancel", 0, True, False, "", False, False, "", False)

            ' Unlike CancelMainScreenTasks, this does not test for Nothing first; a missing object
            ' ends in the catch below.
            m_objMainScreenRequestsManagerToken.Cancel()
        Catch ex As Exception
            WriteErrorToFile("clsSite", "CancelControllersMainScreensProcesses", 0, 0, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Both branches log the communication error code and then run ActivateDisconnectionProcess
    ''' with the same data. For primitive payloads such as an Integer or Boolean, the error code is
    ''' logged only when a manager exists.
    ''' </summary>
    Private Sub HandleConnectionShutDown(ShutDownData As Object)
        WriteLoggerFile("clsSite", "HandleConnectionShutDown", 0, 0, "", 0, True, False, "", False, False, "", False)
        If ShutDownData.GetType.IsPrimitive Then
            If m_objCommunication IsNot Nothing Then
                WriteLoggerFile("clsSite", "HandleConnectionShutDown", 0, 0, String.Format("LangKey_CommunicationError_{0}", m_objCommunication.CommunicationError.ErrorCode.ToString), 0, True, False, "", False, False, "", False)
            End If

            ActivateDisconnectionProcess(ShutDownData)
            Exit Sub
        End If

        ' Non-primitive payloads, such as a String, log the manager's error code directly.
        If ShutDownData.GetType.IsPrimitive = False Then
            WriteLoggerFile("clsSite", "HandleConnectionShutDown", 0, 0, String.Format("LangKey_CommunicationError_{0}", m_objCommunication.CommunicationError.ErrorCode.ToString), 0, True, False, "", False, False, "", False)

            ActivateDisconnectionProcess(ShutDownData)
        End If

    End Sub

    ''' <summary>
    ''' Clears the site's main members and sets m_boolStopSearchProcess. It marks a shutdown only
    ''' when the disconnection was not caused by a device change. DirectCommunicationSearchProcess
    ''' reads m_boolConnectionShutdown on every pass and ends the search when it is set.
    ''' </summary>
    Private Sub ActivateDisconnectionProcess(DisconnectData As Object)

        Try
            SetClassMainMembersToThereDefaults()
            m_boolStopSearchProcess = True
            If m_boolCommunicationDeviceChanged = False Then
                m_boolConnectionShutdown = True

            End If


        Catch ex As Exception
            ' Exceptions are logged and swallowed, so the callers go on with their remaining
            ' steps.
            Utilities.WriteErrorToFile("clsSite", "ActivateDisconnectionProcess", 0, 0, ex.ToString())
        End Try

    End Sub

    Private Sub HandleCommunicationErrors(CommunicationErrorData As Object)
    End Sub

    ''' <summary>
    ''' Sets the end flag first, so a connection result arriving from then on is ignored. A
    ''' disconnect is requested only when the status is CONNECTED, and main-screen tasks are
    ''' cancelled before it.
    ''' </summary>
    Public Sub HandleApplicationEndRequest()
        m_boolApplicationEndRequest = True
        WriteLoggerFile("clsSite", "HandleApplicationEndRequest", 0, 0, "Receive Request For Ending the program", 0, True, False, "", False, False, "", False)
        If CommunicationStatusIsConnect() = True Then
            WriteLoggerFile("clsSite", "HandleApplicationEndRequest", 0, 0, "CommunicationStatusIsConnect is true", 0, True, False, "", False, False, "", False)
            CancelMainScreenTasks()
            m_objCommunication.Disconnect()
        End If
    End Sub

    ''' <summary>
    ''' Skips cancellation when no token object exists, instead of relying on an exception handler.
    ''' </summary>
    Friend Sub CancelMainScreenTasks()
        If m_objMainScreenRequestsManagerToken IsNot Nothing Then
            WriteLoggerFile("clsSite", "CancelMainScreenTasks", 0, 0, "m_objMainScreenRequestsManagerToken.Cancel", 0, True, False, "", False, False, "", False)
            m_objMainScreenRequestsManagerToken.Cancel()
        End If
    End Sub

    Private Sub AbortDailingRemoteModem()
        m_objCommunication.Disconnect()
    End Sub

    ''' <summary>
    ''' Rebuilds the delay list in a fixed order: index 0 holds 0, then local, modem and internet
    ''' delays. CreateCommunicationLayer and SetConnectionForTest index it by transporter type, so
    ''' it must be filled before they run.
    ''' </summary>
    Private Sub ResetTransporterDeviceDelayTime()
        Me.m_arrayIntDefaultTransporterDelayTime.Clear()
        Me.m_arrayIntDefaultTransporterDelayTime.AddRange({0, config_set.comm_set.LocalDeviceDelayTime,
                                                           config_set.comm_set.ModemDeviceDelayTime, config_set.comm_set.InternetDeviceDelayTime})

    End Sub

    ''' <summary>
    ''' Starts the search on a separate thread and returns True as soon as that thread is started,
    ''' not when the search ends. The final outcome goes to the requester through
    ''' NotifyRequestApplicant.
    ''' </summary>
    Private Function StartSearchControllerInSite(Request As clsRNBLEngine.RNBLRequest) As Boolean
        ' The search is refused only when SearchControllerAtApplicationStart is False and
        ' ShowAviSetting is True together. For example, False with ShowAviSetting False still
        ' searches.
        If config_set.global_set.SearchControllerAtApplicationStart = False And config_set.DebugSet.ShowAviSetting = True Then
            Utilities.WriteErrorToFile("", "", 0, 0, "SearchControllerAtApplicationStart = False")
            Return False
        End If
        Try
            PrepareForSearch()
            ' The flag is set before the thread starts, so it is already True when the thread's
            ' first step runs.
            m_boolSearchInProcess = True

            RunThread(AddressOf SearchProcessMainThread, Request)
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("clsSite", "StartSearchControllerInSite", 0, 0, ex.ToString())
        End Try
        ' Reached only after an exception in PrepareForSearch or RunThread.
        Return False
    End Function


#Region "New Source Code For Search Process in System Start"
    ''' <summary>
    ''' notDefine and DirectCommunicationMultiCom take the polling state machine; every other
    ''' communication type takes the multi-port controller list.
    ''' </summary>
    Private Sub SearchProcessMainThread(Request As clsRNBLEngine.RNBLRequest)
        If m_objGUIConfig.CommunicationType = eCommType.notDefine OrElse m_objGUIConfig.CommunicationType = eCommType.DirectCommunicationMultiCom Then
            DirectCommunicationSearchProcess(Request)
        Else
            MultiComPortSearchProcess(Request)
        End If

    End Sub

    ''' <summary>
    ''' Polls m_enumSreachProcessState every 5 ms until it becomes NotActive. Within this method
    ''' only the Initiating branch and the shutdown check change the state. Pinging, OfflinePing and
    ''' Initializing repeat their step on each pass until the state is changed elsewhere.
    ''' </summary>
    Private Sub DirectCommunicationSearchProcess(Request As clsRNBLEngine.RNBLRequest)
        Try
            WriteLoggerFile("clsSite", "DirectCommunicationSearchProcess", 0, 0, "Start SEARCH (" & m_enumSreachProcessState.ToString() & ")", 0, config_set.DebugSet.LogScanProcess, True, "", False, True, "", False)
            Dim tStartSearch As Date = Date.Now
            While m_enumSreachProcessState <> DalnoMex.SearchProcessStates.NotActive
                WriteLoggerFile("", "", 0, 0, "SEARCH STATE: " & m_enumSreachProcessState.ToString(), 0, config_set.DebugSet.LogScanProcess, True, "", False, False, "", False)
                ' A shutdown forces NotActive and raises UpdateSystemLoadingFinishState. The
                ' Select below then matches no case, and the loop exits at its next test.
                If m_boolConnectionShutdown = True Then
                    m_enumSreachProcessState = DalnoMex.SearchProcessStates.NotActive
                    WriteLoggerFile("", "", 0, 0, "CONNECTION SHUTDOWN,  SEARCH STATE: " & m_enumSreachProcessState.ToString(), 0, config_set.DebugSet.LogScanProcess, True, "", False, False, "", False)
                    EventManagerObj.Raise_Event(clsEventsManager.Events.UpdateSystemLoadingFinishState, Nothing)
                End If
                Select Case m_enumSreachProcessState
                    Case DalnoMex.SearchProcessStates.Initiating
                        ' Each new search starts with empty loading and failed-controller
                        ' collections, replacing those of any earlier search.
                        m_listControllersLoading = New Dictionary(Of Integer, ControllerManagerContainer)
                        m_listFailedInitControllers = New List(Of Integer)
                        ' Offline communication simulates the ping responses instead of pinging
                        ' real devices.
                        If m_objGUIConfig.IsOfflineCommunication Then
                            m_enumSreachProcessState = DalnoMex.SearchProcessStates.OfflinePing
                        Else
                            m_enumSreachProcessState = DalnoMex.SearchProcessStates.Pinging
                        End If

                    Case DalnoMex.SearchProcessStates.Pinging
                        PingControllersProcess()


                    Case DalnoMex.SearchProcessStates.OfflinePing
                        SimulateOfflineControllersPing() ' Simulates the devices responses. So we will initiate the response manager of this controller.


                    Case DalnoMex.SearchProcessStates.Initializing
                        WaitForSiteControllersToLoad()

                End Select
                Threading.Thread.Sleep(5)
            End While

            Dim tEndSearch As Date = Date.Now
            Utilities.WriteSystemLoadingActionToPerformanceLog("SearchProcess", tStartSearch, tEndSearch)

            ' Reached both after a normal end and after a shutdown stopped the loop; both report
            ' API_SUCCESS.
            NotifyRequestApplicant(Request, eRNBLResult.API_SUCCESS)

            ' The history tables manager is started on its own thread only after the requester has
            ' been notified.
            RunThread(Sub(o) startControllersHistoryTablesManager(), Nothing)

        Catch ex As Exception
            WriteErrorToFile("clsSite", "DirectCommunicationSearchProcess",
                             0, 0, "Error getting site ready for work: " & ex.ToString)
            NotifyRequestApplicant(Request, eRNBLResult.API_ERROR)
        End Try
    End Sub


    ''' <summary>
    ''' Works from the controller list that the multi-port connection reports, not from a ping loop.
    ''' Controllers with rooms go through InitalizeAndReadRooms, and the rest get a single manager
    ''' each. With an empty list, only the error line is logged, and the site still raises the
    ''' loading-finish event, waits and reports success.
    ''' </summary>
    Private Sub MultiComPortSearchProcess(Request As clsRNBLEngine.RNBLRequest)
        Try
            Dim lstConnectedControllers As List(Of cXMLController) = GetConnectedControllers()
            If lstConnectedControllers Is Nothing OrElse lstConnectedControllers.Count = 0 Then
                WriteErrorToFile("clsSite", "MultiportSearchProcess", 0, 0, "Didn't find any connected controller.")
            End If

            For Each cntrllr In lstConnectedControllers
                If cntrllr.NumberOfRooms > 0 Then
                    InitalizeAndReadRooms(cntrllr)
                Else
                    CreateNewFoundControllerMgr(cntrllr)
                End If
            Next
            ' The loading-finish event is raised before the loaders are awaited, and success is
            ' reported only after WaitForSiteControllersToLoad returns.
            EventManagerObj.Raise_Event(clsEventsManager.Events.UpdateSystemLoadingFinishState, Nothing)
            WaitForSiteControllersToLoad()
            NotifyRequestApplicant(Request, eRNBLResult.API_SUCCESS)
        Catch ex As Exception
            WriteErrorToFile("clsSite", "MultiportSearchProcess", 0, 0, "Error getting site ready for work: " & ex.ToString)
            NotifyRequestApplicant(Request, eRNBLResult.API_ERROR)
        End Try
    End Sub

    ''' <summary>
    ''' Creates a manager for one controller, registers its events and starts a loader task. It then
    ''' stores the loader, its token source and the manager in m_listControllersLoading under the
    ''' device address.
    ''' </summary>
    Private Sub CreateNewFoundControllerMgr(Controller As cXMLController)
        Dim tDevicePreferences As DeviceProtocolPreferences
        tDevicePreferences.DeviceType = Controller.DeviceModelType

        ' Forces the shared history interval to 10 minutes before it is passed to the manager; the
        ' change stays in the global configuration.
        If config_set.global_set.HistoryUpdateIntervalsInMinutes <> 10 Then config_set.global_set.HistoryUpdateIntervalsInMinutes = 10
        Dim tControllerManager As clsControllerManager = New clsControllerManager(Controller.DeviceAddress, m_objCommunication, tDevicePreferences, m_enumInterfaceConfiguration, config_set.global_set.HistoryUpdateIntervalsInMinutes)
        RegisterControllerManagerEvents(tControllerManager)
        Dim tTokenSource As New CancellationTokenSource
        ' The loader may start before the container is added on the next line; InitSiteController
        ' covers this by spinning until the entry appears. The token lets the loader be cancelled
        ' before it starts.
        Dim tLoader As Task = Task.Factory.StartNew(Sub() InitSiteController(Controller.DeviceAddress), Controller.DeviceAddress, tTokenSource.Token)
        m_listControllersLoading.Add(Controller.DeviceAddress, New ControllerManagerContainer(tLoader, tTokenSource, tControllerManager))
        m_intHousesFound += 1
        ' Reports the controller as a passed ping. The multi-monitor list carries the address,
        ' True and room number 0.
        EventManagerObj.Raise_Event(clsEventsManager.Events.AddHouse, New clsHouseScan(Controller.DeviceAddress, eScanUpdateType.PING, eScanUpdateResult.PASSED, eScanUpdateMessage.NONE))
        EventManagerObj.Raise_Event(clsEventsManager.Events.UpdateConnectionMultiMonitor, New List(Of Object)({Controller.DeviceAddress, True, 0}))

    End Sub

    ''' <summary>
    ''' The loader task of a found controller: initialises the manager that the loading list
    ''' holds under ControllerNumber, reporting to ControllerDoneInitHandle. The task may start
    ''' before its container is added, so it waits up to 5 s for it.
    ''' </summary>
    Private Sub InitSiteController(ByVal ControllerNumber As Integer)
        Dim objContainer As ControllerManagerContainer = Nothing
        ' The lookup takes the dictionary's lock on each try and stops as soon as the entry is
        ' found or after 5000 ms.
        SpinWait.SpinUntil(Function()
                               SyncLock m_listControllersLoading
                                   Return m_listControllersLoading.TryGetValue(ControllerNumber, objContainer)
                               End SyncLock
                           End Function, 5000)
        ' After the timeout, the controller is not initialised and ControllerDoneInitHandle is not
        ' called for it.
        If objContainer Is Nothing Then Exit Sub
        objContainer.Manager.InitializeManager(New clsControllerManager.ControllerInitializeDoneCallBack(AddressOf ControllerDoneInitHandle), m_objGUIConfig.IsOfflineCommunication, config_set.comm_set.IsSaveToOffline)
    End Sub

    ''' <summary>
    ''' Creates a manager for one room of a host controller, stored under a key built from the host
    ''' and room numbers. Unlike CreateNewFoundControllerMgr, it does not call
    ''' RegisterControllerManagerEvents.
    ''' </summary>
    Private Sub CreateNewFoundRoom(Controller As cXMLController, HostControllerNumber As Integer, RoomNumber As Integer)
        Dim tDevicePreferences As DeviceProtocolPreferences

        tDevicePreferences.DeviceType = Controller.DeviceModelType

        If config_set.global_set.HistoryUpdateIntervalsInMinutes <> 10 Then config_set.global_set.HistoryUpdateIntervalsInMinutes = 10

        Dim tControllerManager As clsControllerManager = New clsControllerManager(HostControllerNumber, m_objCommunication, tDevicePreferences, m_enumInterfaceConfiguration, config_set.global_set.HistoryUpdateIntervalsInMinutes)
        Dim tTokenSource As New CancellationTokenSource
        Dim tLoader As Task = Task.Factory.StartNew(Sub() InitSiteController(HostControllerNumber), HostControllerNumber, tTokenSource.Token)
        ' The key is HostControllerNumber * 1000 + RoomNumber. For example, host 12 room 3 gives
        ' 12003, so room numbers below 1000 give distinct keys for each host.
        m_listControllersLoading.Add(HostControllerNumber * 1000 + RoomNumber, New ControllerManagerContainer(tLoader, tTokenSource, tControllerManager))
        m_intHousesFound += 1

        EventManagerObj.Raise_Event(clsEventsManager.Events.AddHouse, New clsHouseScan(HostControllerNumber, eScanUpdateType.PING, eScanUpdateResult.PASSED, eScanUpdateMessage.NONE))
        ' The multi-monitor list carries the host number, True and the actual room number, where a
        ' controller without rooms sends 0.
        EventManagerObj.Raise_Event(clsEventsManager.Events.UpdateConnectionMultiMonitor, New List(Of Object)({HostControllerNumber, True, RoomNumber}))

    End Sub

#End Region

End Class
