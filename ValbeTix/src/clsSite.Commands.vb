' Serves as the command layer of the site: it takes requests from the engine and the GUI and
' routes each one to the controller manager stored in dicControllerManagers under the house
' number. HandleSpecificRequest dispatches requests by kind. Searches run on the calling thread
' through Search or SearchSingleHoues, which share the m_boolSearchInProcess and m_enumSearchMode
' state. Menu-layout and dashboard requests go through RunThread, build their results in shared
' members, and finish by calling NotifyRequestApplicant with success or error. Send-to-all checks
' compare source and target controller info and record each failing house in
' m_listValidationHouseFailed. Handlers at the end of the class pass controller-manager
' notifications on as this class's events.
Imports ValbeTix.RNBLEnumeratorsAndConstants
Imports Communication
Imports Communication.CommunicationManager
Imports DalnoMex
Imports Newtonsoft.Json
Imports System.IO
Imports ValbeTix.clsControllersStatuses

Partial Friend Class clsSite
    Implements IDisposable

#Region "Members"

#Region "GUI events"

    ''' <summary>
    ''' The relay handlers at the end of this class raise these events, passing along the house and
    ''' room numbers the controller manager reported.
    ''' </summary>
    Event AlarmsChanged As AlarmsChangedEventHandler
    Event OverviewStatusUpdated As OverviewStatusUpdatedEventHandler
    Event TempReminderMessage As TempReminderMessageEventHandler
    Event WarningMessage As WarningMessageEventHandler
    Event SendToAllStatus As SendToAllStatusEventHandler
    Event MenuUpdated As MenuUpdatedEventHandler
    Event TableEditModeEnded As TableEditModeEndedEventHandler
    Event SwitchesChanged As SwitchesChangedEventHandler
    Event UnitsChanged As UnitsChangedEventHandler
    Event SystemLockedOK As SystemLockedOKEventHandler
    Event ISControllerLocked As ISControllerLockedEventHandler
    Event SystemUnLockedOK As SystemUnLockedOKEventHandler

#End Region

#Region "Scan"

#End Region

#Region "Request response"

#End Region

#End Region

#Region "Send to all"
    ''' <summary>
    ''' Returns 0, 2 or 4. For a controller type outside the excluded ranges, table 17 gives 2,
    ''' table 9 gives 4, and table 1 gives 0.
    ''' </summary>
    Private Function ValidSentToAll(ByVal TableId As Integer, MainHouse As cController) As Integer
        ' The controller type is checked first, so for types 1–3, 8 and 30–32 the table id is
        ' never examined and the result is always 0.
        Select Case MainHouse.ControllerInfo.ControllerType
            Case 1 To 3, 8
                Return 0
            Case 30 To 32
                Return 0
            Case Else

                Select Case TableId
                    Case 16, 92, 93, 17, 18, 24, 32, 34, 66, 98, 115, 85, 86, 87, 88, 71, 72, 74, 134, 100298, 100134, 100108 '  ENV_STAT_ICON   
                        Return 2
                    Case 7, 8, 9, 10, 11                        ' Controllers Parlex P2  #6
                        Return 4
                End Select
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' Returns True only when no check sets an error message. On failure, the house and the message
    ''' are recorded through AddSendToAllError.
    ''' </summary>
    Private Function CheckTargetHouseVersionValidForReceive(ByVal SourceHouse As cController, ByVal checkedHouse As cController) As Boolean
        ' The checks below run in sequence and each failing check overwrites this message, so only
        ' the last failure is kept. If both memory version and type differ, the recorded message
        ' is the TypeDiff one.
        Dim strErrMsg As String = String.Empty
        Dim ValidMajorControllers As New List(Of Integer)({ControllerType.R12, ControllerType.AngleR48})
        If SourceHouse.ControllerInfo.ControllerMemoryVersion <> checkedHouse.ControllerInfo.ControllerMemoryVersion Then
            strErrMsg = $"LangKey_SendToAllErr_VersionDiff||{checkedHouse.ControlNumber}||$LangKey_Memory"
        End If
        ' A major-version difference is tolerated only when both majors are in
        ' ValidMajorControllers. With R12 on the source and AngleR48 on the target this passes,
        ' but with R12 against any other differing value it fails.
        If Not (ValidMajorControllers.Contains(SourceHouse.ControllerInfo.ControllerVersionMajor) And ValidMajorControllers.Contains(checkedHouse.ControllerInfo.ControllerVersionMajor)) AndAlso SourceHouse.ControllerInfo.ControllerVersionMajor <> checkedHouse.ControllerInfo.ControllerVersionMajor Then
            strErrMsg = $"LangKey_SendToAllErr_VersionDiff||{checkedHouse.ControlNumber}||$LangKey_Major"
        End If
        If SourceHouse.ControllerInfo.ControllerVersionMinor <> checkedHouse.ControllerInfo.ControllerVersionMinor Then
            strErrMsg = $"LangKey_SendToAllErr_VersionDiff||{checkedHouse.ControlNumber}||$LangKey_Minor"
        End If
        If SourceHouse.ControllerInfo.ControllerType <> checkedHouse.ControllerInfo.ControllerType Then
            strErrMsg = $"LangKey_SendToAllErr_TypeDiff||{checkedHouse.ControlNumber}"
        End If
        If strErrMsg = String.Empty Then
            Return True
        Else
            AddSendToAllError(checkedHouse.ControlNumber, strErrMsg)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Each failing house gets its own inner dictionary mapping API_ERROR to a message made of
    ''' "||"-separated parts: a language key, the house number and, for version differences, a
    ''' second language key.
    ''' </summary>
    Private Sub AddSendToAllError(ByVal HouseNumber As Integer, ByVal ErrorMsg As String)
        Dim InnerDict As New Dictionary(Of eRNBLResult, String)
        InnerDict.Add(eRNBLResult.API_ERROR, ErrorMsg)
        m_listValidationHouseFailed.Add(HouseNumber, InnerDict)
        InnerDict = Nothing
    End Sub

#End Region

#Region "Request"

    ''' <summary>
    ''' Only the four kinds listed below are handled, and any other kind falls through without
    ''' action. The two search kinds run on the caller's thread, while layout and site-info requests
    ''' are handed to RunThread.
    ''' </summary>
    Private Sub HandleSpecificRequest(ByVal Request As clsRNBLEngine.RNBLRequest, ByVal CancelPreviousRequests As Boolean)
        ' Aborting happens before dispatch, so a new request can stop earlier main-controller work
        ' before it starts.
        If CancelPreviousRequests = True Then
            AbortMainControllerThread()
        End If

        Select Case Request.Kind
            Case clsRNBLEngine.eRequestKind.Search
                HandleSearchRequest(Request)

            Case clsRNBLEngine.eRequestKind.SearchRange
                HandleSearchRangeRequest(Request)

            Case clsRNBLEngine.eRequestKind.ControllersMenuLayout
                RunThread(AddressOf HandleRequestForControllersMenuLayout, Request)

            Case clsRNBLEngine.eRequestKind.SiteControllersInfo
                RunThread(AddressOf HandleRequestForSiteControllersInfo, Request)

        End Select
    End Sub

#End Region

#Region "Connect / Disconnect"

    ''' <summary>
    ''' If the RNBL system is set to Fast Polling Mode (or is the RS232 protocol),
    ''' the RNBL will call the Connect method specified in the protocol. 
    ''' </summary>
    Friend Function ConnectToLocalDevice(ByVal Callback As Action(Of Boolean, String, eSystemError)) As Boolean

        ' With MultiComPortXML, success is reported at once through the callback, and no
        ' connection is attempted or callback stored.
        If m_objGUIConfig.CommunicationType = eCommType.MultiComPortXML Then
            Callback.Invoke(True, String.Empty, eSystemError.ErrNONE)
            Return True
        Else

            ' In offline mode the callback is stored first, because
            ' HandleConnectionProccessComplete is called directly to finish the connection
            ' sequence without opening a port.
            If m_objGUIConfig.IsOfflineCommunication = True OrElse config_set.comm_set.RuntimeMode = Utilities.RuntimeMode.OffLine Then

                m_objConnectResultCallback = Callback
                ResetTransporterDeviceDelayTime()

                HandleConnectionProccessComplete(True)
                Return True

            Else

                Try

                    ' Online connections always use RS_Bus_Controller_Modem. The setting is
                    ' rewritten and pushed to the communication object whenever it differs.
                    If config_set.comm_set.conn_type <> Utilities.TransportDevices.RS_Bus_Controller_Modem Then
                        config_set.comm_set.conn_type = Utilities.TransportDevices.RS_Bus_Controller_Modem
                        m_objCommunication.ConnectionType = config_set.comm_set.conn_type
                    End If

                    ' The callback is stored before EstablishConnection so the result can be
                    ' delivered later. Returning True here only means the call did not throw.
                    m_objConnectResultCallback = Callback
                    ResetTransporterDeviceDelayTime()
                    EstablishConnection("", config_set.comm_set.port_name, config_set.comm_set.baud_rate, "", "", "", "", "", False, -1)

                    Return True

                Catch ex As Exception

                    ' On failure the error is logged and False is returned, but the stored
                    ' callback is not invoked from this method.
                    Utilities.WriteErrorToFile("clsSite", "Connect", 0, 0, ex.ToString)

                End Try

                Return False

            End If

        End If

    End Function

#End Region

#Region "Search"

    ''' <summary>
    ''' Refuses with False whenever any search is running, whatever its mode. Otherwise it resets
    ''' the GUI data, sets the scan-image flag and the list of houses, and returns
    ''' StartSearchControllerInSite's result.
    ''' </summary>
    Friend Function Search(ByVal listOfHousesToSearch As List(Of Integer), ByVal Request As clsRNBLEngine.RNBLRequest) As Boolean
        If m_boolSearchInProcess = True Then
            Return False ' Search is already on
        Else
            InitializeGUIDataObject()
            m_boolMapScanImage = True
            SetSearchList(listOfHousesToSearch)

            Try
                Return StartSearchControllerInSite(Request)

            Catch ex As Exception
                ' Exceptions are logged with SiteFindFailure into m_dtErrorsForGUI, and False is
                ' returned.
                Utilities.WriteErrorToFile("clsSite", "Search", 0, 0, ex.ToString, 0, False, "", m_dtErrorsForGUI, ErrorCode:=RNBL_ERRORS_CODES.SiteFindFailure)
            End Try

            Return False
        End If

    End Function

    ''' <summary>
    ''' Unlike Search, this proceeds while a search is running if the mode is Range.
    ''' HandleSearchRangeRequest sets that mode just before calling, so calls from that path always
    ''' pass this guard.
    ''' </summary>
    Friend Function SearchSingleHoues(ByVal housesToSearch As Integer, ByVal Request As clsRNBLEngine.RNBLRequest) As Boolean
        If m_boolSearchInProcess = True AndAlso m_enumSearchMode <> SearchMode.Range Then
            Return False ' Search is already on

        Else
            InitializeGUIDataObject()
            m_boolMapScanImage = True
            SetSearchList(housesToSearch)

            Try
                Return StartSearchControllerInSite(Request)
            Catch ex As Exception
                Utilities.WriteErrorToFile("clsSite", "Search", 0, 0, ex.ToString, 0, False, "", m_dtErrorsForGUI, ErrorCode:=RNBL_ERRORS_CODES.SiteFindFailure)
            End Try

            Return False

        End If

    End Function

#End Region

#Region "Check Validation"

    ''' <summary>
    ''' Delegates to the house's controller manager. A non-empty ErrorMsg is also sent to the
    ''' applicant as API_ERROR without a request object. Any exception is logged and Nothing is
    ''' returned, so callers must handle Nothing.
    ''' </summary>
    Friend Function CheckValidation(ByVal TokenID As String, ByVal MenuID As Integer, ByVal Value As Object, ByVal RowNumber As Short, ByVal ColumnNumber As Short, ByVal TableData As DataTable, ByVal HouseNumber As Integer, ByVal RoomNumber As Integer) As clsCheckValidationResult

        Try
            Dim ValidationResult As clsCheckValidationResult = dicControllerManagers(HouseNumber).CheckValidation(TokenID, RoomNumber, MenuID, Value, RowNumber, ColumnNumber, TableData)

            If Not String.IsNullOrEmpty(ValidationResult.ErrorMsg) Then
                NotifyRequestApplicant(Nothing, eRNBLResult.API_ERROR, Nothing, ValidationResult.ErrorMsg)
            End If

            Return ValidationResult
        Catch ex As Exception
            Utilities.WriteErrorToFile("clsSite", "CheckValidation", 0, 0, $"Failed to check validation for menu ID {MenuID} with error: {ex.Message}")
        End Try

        Return Nothing
    End Function

    Friend Sub CancelSendToAll(ByVal TokenID As String, ByVal MenuID As Integer, ByVal HouseNumber As Integer, ByVal RoomNumber As Integer)
        Try

            ' Cancelling is expressed as a send-to-all call with no table and the True flag.
            dicControllerManagers(HouseNumber).SendToAllTransmitTableToControllerMainThread(Nothing, True)

        Catch ex As Exception
            Utilities.WriteErrorToFile("clsSite", "CheckValidation", 0, 0, $"Failed to check validation for menu ID {MenuID} with error: {ex.Message}")
        End Try


    End Sub

#End Region

#Region "Rules Handler"

    ''' <summary>
    '''Return MixMaxObject in case error return Nothing 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function GetMinMaxValue(ByVal TokenID As String, ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal MenuID As Integer, ByVal RowNumber As Short, ByVal ColumnNumber As Short, TableData As DataTable, UserUnitSettings As Object) As clsNumricMinMaxValueObject

        ' Returns the manager's min/max object unchanged, or Nothing after logging any exception.
        Try
            Return dicControllerManagers(HouseNumber).GetMinMaxValue(TokenID, RoomNumber, MenuID, RowNumber, ColumnNumber, TableData, UserUnitSettings)
        Catch ex As Exception
            Utilities.WriteErrorToFile("clsSite", "GetMinMaxValue", 0, 0, ex.ToString)
        End Try

        Return Nothing

    End Function

#End Region

    Friend Sub ConfirmSwitches(ByVal HouseNumber As Integer)

        ' There is no Try here, so exceptions from the lookup or the manager reach the caller, as
        ' they do in the confirm, login and lock methods below.
        dicControllerManagers(HouseNumber).SetConfirmSwitches()

    End Sub

    Friend Sub BoomButtonClick(ByVal HouseNumber)

        If Not IsBoomRunning Then
            m_objBoomButtonCancelToken = New System.Threading.CancellationTokenSource()
            token = m_objBoomButtonCancelToken.Token

            Task.Factory.StartNew(Sub()

                                  End Sub, token)
        Else

            If m_objBoomButtonCancelToken IsNot Nothing Then
                IsBoomRunning = Not IsBoomRunning
                Using m_objBoomButtonCancelToken
                    m_objBoomButtonCancelToken.Cancel()
                End Using

                m_objBoomButtonCancelToken = Nothing
                m_objBoomButtonCancelToken = Nothing
            End If

        End If
    End Sub

#Region "Temp reminder"

    Friend Sub ConfirmTempReminder(ByVal HouseNumber As Integer)

        dicControllerManagers(HouseNumber).ConfirmTempReminder()

    End Sub

#End Region

#Region "Warning"

    Friend Sub ConfirmWarning(ByVal HouseNumber As Integer)

        dicControllerManagers(HouseNumber).ConfirmWarning()

    End Sub

#End Region

#Region "Login"

    Friend Sub LogIn(ByVal houseNumber As Integer, ByVal userName As String, ByVal password As String)

        dicControllerManagers(houseNumber).LogIn(userName, password)

    End Sub

#End Region

#Region "SystemLocked"
    Friend Sub SystemLocked(ByVal HouseNumber As Object)

        dicControllerManagers(HouseNumber).SystemLocked()

    End Sub

#End Region


#Region "Ping"

    ''' <summary>
    ''' Returns 1 when the ping succeeds and -1 when it fails or throws. The two dictionaries turn
    ''' the Boolean result into log text and the return code.
    ''' </summary>
    Friend Function PingController(Optional ByVal TargetControllerID As Integer = 1) As Integer

        Dim boolReturnValue As Boolean = True

        Dim obj_Error_Code As Byte = 0
        Dim obj_Associated_Code As Byte = 0
        Dim obj_Sub_Associated_Code As Byte = 0

        Dim dicReasonsStrings As New Dictionary(Of Boolean, String)
        Dim dicReasonsCodes As New Dictionary(Of Boolean, Integer)

        dicReasonsStrings.Add(True, "SUCCEDED")
        dicReasonsStrings.Add(False, "FAILED")

        dicReasonsCodes.Add(True, 1)
        dicReasonsCodes.Add(False, -1)

        Utilities.WriteLoggerFile("clsSite", "PingController", TargetControllerID, 0, "Ping To House: " & TargetControllerID, 0, True)

        Try
            boolReturnValue = m_objCommunication.MessageAssembly.Ping(TargetControllerID, obj_Error_Code, obj_Associated_Code, obj_Sub_Associated_Code)

            Utilities.WriteLoggerFile("clsSite", "PingController", TargetControllerID, 0, "Ping To House: " & TargetControllerID & " ===>  '" & dicReasonsStrings(boolReturnValue) & "'", 0, True)

        Catch ex As Exception
            ' An exception counts as a failed ping, so the caller still gets -1 rather than an
            ' exception.
            boolReturnValue = False
            Utilities.WriteErrorToFile("clsSite", "PingController", 0, 0, "Ping To House: " & TargetControllerID & " Result an Error:  " & vbNewLine & ex.ToString)

        End Try

        Return dicReasonsCodes(boolReturnValue)

    End Function
#End Region

#Region "Controller Status"

    ''' <summary>
    ''' Get The Controller Status, We Want to Get As Soon As Possible The Status
    ''' And We Start A Task With No Es,
    ''' GetStatus Function Checks If The Status has came from transporter
    ''' When a status return, we check the status and Checksum and fire ControllerStatusGot
    ''' In Process Table, the response of this command Fires CheckProcessInProgress which will call GetControllerSystemTime
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub GetControllerStatus(ByVal HouseNumber As Integer, ByVal Request As clsRNBLEngine.RNBLRequest)

        Utilities.WriteLoggerFile("clsSite", "GetControllerStatus", 0, 0, $"GetControllerStatus was called.", 0, config_set.DebugSet.LogRequestsHandling, False, "", False, False)
        ' Only on the ETH interface is the commands watchdog restarted before the status work is
        ' queued.
        If InterfaceConfiguration = eInterfaceConfiguration.ETH Then
            RestartCommandsRequestsWatchDogTimer()
        End If

        ' The manager call runs on the thread pool, so this method returns before the status is
        ' fetched, and nothing here waits on the task.
        Task.Run(Sub()

                     dicControllerManagers(HouseNumber).GetControllerStatus(Request)

                 End Sub)

    End Sub

#End Region

#Region "Thread Handler"

    ''' <summary>
    ''' Checks every drive without stopping early and returns True if any drive name contains "D:".
    ''' </summary>
    Private Function IsDriveDExist() As Boolean
        Dim DiskExist As Boolean = False
        Dim drivesList As List(Of DriveInfo) = DriveInfo.GetDrives().ToList()
        For Each drive As DriveInfo In drivesList
            If drive.Name.Contains("D:") Then
                DiskExist = True
            End If
        Next

        Return DiskExist
    End Function

#Region "Requests"

    Private Sub HandleSearchRequest(ByVal Request As clsRNBLEngine.RNBLRequest)
        Try
            Dim intSearchedHouses As List(Of Integer)
            ' The mode is set to All before Search checks its guard, so it changes even when
            ' Search then refuses.
            m_enumSearchMode = SearchMode.All
            intSearchedHouses = New List(Of Integer)
            ' Each request property adds its house number in order, and duplicates are kept.
            For Each request_property In Request.Properties
                intSearchedHouses.Add(request_property.HouseNumber)
            Next

            Search(intSearchedHouses, Request)

        Catch ex As Exception
            Utilities.WriteErrorToFile("clsSite", "HandleSearchRequest", 0, 0, ex.Message)
        End Try

    End Sub

    Private Sub HandleSearchRangeRequest(ByVal Request As clsRNBLEngine.RNBLRequest)
        Try
            m_enumSearchMode = SearchMode.Range
            ' Only the first property's Value is used. An empty property list throws here, and the
            ' error is logged in the handler's catch.
            m_intHousesToSearch = Request.Properties(0).Value

            SearchSingleHoues(m_intHousesToSearch, Request)

        Catch ex As Exception
            Utilities.WriteErrorToFile("clsSite", "HandleSearchRangeRequest", 0, 0, ex.Message)
        End Try

    End Sub

    Private Sub HandleRequestForControllersMenuLayout(ByVal Request As clsRNBLEngine.RNBLRequest)

        ' The abort-searching timer is reset first, before any layout is gathered.
        EventManagerObj.Raise_Event(clsEventsManager.Events.AbortSearchingTimerReset, Nothing, 0, Nothing, 0, "HandleRequestForControllersMenuLayout")

        Dim Start As Date = Date.Now

        Try
            ' The previous result dictionary is disposed and replaced, so each request starts from
            ' an empty m_objRequestReturn keyed by house number.
            Utilities.DisposeObject(m_objRequestReturn)
            m_objRequestReturn = New Dictionary(Of Integer, clsControllerLayout)

            For Each request_property In Request.Properties

                ' Houses whose manager is Nothing, or whose controller is Nothing, are left out of
                ' the result rather than failing the request.
                If dicControllerManagers(request_property.HouseNumber) IsNot Nothing Then

                    Dim objController As cController
                    Dim Menu As clsMenuItem
                    Dim ControllerInfo As clsControllerInfo
                    If TypeOf (dicControllerManagers(request_property.HouseNumber)) Is clsRoomsManager Then

                        ' A rooms manager is represented by its first room's controller. A rooms
                        ' manager with no rooms throws here, and the whole request ends with
                        ' API_ERROR.
                        Dim FirstRoom = CType(dicControllerManagers(request_property.HouseNumber), clsRoomsManager).Rooms.First()
                        objController = FirstRoom.Value.Controller
                        If objController IsNot Nothing Then
                            Menu = objController.ExportMenu
                            ControllerInfo = New clsControllerInfo(objController.ControllerInfo)

                            ' Dictionary.Add throws on a repeated house number, so a request
                            ' listing the same house twice fails entirely with API_ERROR.
                            m_objRequestReturn.Add(request_property.HouseNumber, New clsControllerLayout(dicControllerManagers(request_property.HouseNumber).Status, ControllerInfo, Menu))

                        End If
                    Else

                        objController = dicControllerManagers(request_property.HouseNumber).Controller

                        If objController IsNot Nothing Then
                            Menu = objController.ExportMenu

#Region "ControllerInfo"

                            ControllerInfo = New clsControllerInfo(objController.ControllerInfo)

#End Region
                            m_objRequestReturn.Add(request_property.HouseNumber, New clsControllerLayout(dicControllerManagers(request_property.HouseNumber).Status, ControllerInfo, Menu))

                        End If
                    End If

                End If
            Next

            ' GUI errors are cleared only on the success path, after every house has been
            ' processed.
            m_dtErrorsForGUI.Clear()

            Dim [End] As Date = Date.Now
            Utilities.WriteSystemLoadingActionToPerformanceLog("ControllersMenuLayout", Start, [End])
            NotifyRequestApplicant(Request, eRNBLResult.API_SUCCESS)

        Catch ex As Exception
            Utilities.WriteErrorToFile("clsSite", "HandleRequestForControllersMenuLayout", 0, 0, "Error getting site's controllers menu layouts: " & ex.Message, 0, False, "")
            NotifyRequestApplicant(Request, eRNBLResult.API_ERROR)
        End Try
    End Sub

    ''' <summary>
    ''' The site's web dashboard: each controller manager fills its house row and alarms
    ''' (LoadDashboard), and the tables go back in the request's value.
    ''' </summary>
    Private Sub HandleRequestForSiteControllersInfo(ByVal Request As clsRNBLEngine.RNBLRequest)
        ' Builds the dashboard tables, runs LoadDashboard on every manager concurrently, waits for
        ' all callbacks, fills the global dashboard, and stores the exported DataSet in the first
        ' request property's Value.
        Try
            PrepareWebDashboardTables()
            InitializeUnitTypesTable()
            m_objWebAppsDataHandler.dtUnitTypes = m_dtUnitTypes
            Dim objData As WebAppsDataHandler = m_objWebAppsDataHandler
            ' The countdown starts at 1 so Wait cannot finish while the loop is still registering
            ' managers. With 3 managers the count goes from 1 to 4, the callbacks bring it back to
            ' 1, and the final Signal takes it to 0.
            Using pending As New System.Threading.CountdownEvent(1)
                ' ToList takes a snapshot, so the loop runs over a fixed set of managers.
                For Each mngr As clsControllerManager In dicControllerManagers.LstManagers.ToList()
                    Dim drHouse As DataRow
                    ' Rows are created and added under a lock on objData, because callbacks may
                    ' run concurrently and DataTable writes are not thread-safe.
                    SyncLock objData
                        drHouse = objData.dtHousesData.NewRow()
                    End SyncLock
                    drHouse(WEBDASH_HOUSENUMBER_FIELD) = mngr.ControllerNumber
                    drHouse(WEBDASH_ROOMNUMBER_FIELD) = mngr.RoomNumber
                    ' Each manager adds one count before LoadDashboard starts. Its callback must
                    ' then run exactly once, since a missing signal would block Wait and an extra
                    ' one would make Signal throw.
                    pending.AddCount()
                    mngr.LoadDashboard(drHouse, objData.lstHousesColumns,
                        Sub(ControllerNumber As Integer, RoomNumber As Integer, drResult As DataRow, Alarms As List(Of clsAlarm), IsSuccessful As Boolean)
                            SyncLock objData
                                ' A Nothing row is skipped, and Nothing alarms are treated as an
                                ' empty list, so a failed house still signals without adding data.
                                If drResult IsNot Nothing Then objData.dtHousesData.Rows.Add(drResult)
                                For Each objAlarm As clsAlarm In If(Alarms, New List(Of clsAlarm))
                                    ' Each alarm row takes the room number from the callback
                                    ' argument, the house number from the alarm itself, and the
                                    ' alarm time as text or Nothing.
                                    objData.dtAlarms.Rows.Add(objAlarm.HouseNumber, RoomNumber, objAlarm.Day, objAlarm.AlarmTime?.ToString(), objAlarm.Message, objAlarm.IsActive)
                                Next
                            End SyncLock
                            pending.Signal()
                        End Sub, objData.UnitsHolder)
                Next
                ' Removes the initial count once every manager has been registered, so Wait can
                ' return after the last callback signals.
                pending.Signal()
                pending.Wait()
            End Using
            FillGlobalDashboard()
            ' The result goes back to the applicant inside the request object before
            ' NotifyRequestApplicant is called.
            Request.Properties.First.Value = objData.ExportToDataSet()
            m_dtErrorsForGUI.Clear()
            NotifyRequestApplicant(Request, eRNBLResult.API_SUCCESS)
        Catch ex As Exception
            Utilities.WriteErrorToFile("clsSite", "HandleRequestForSiteControllersInfo", 0, 0, "Error getting site's controllers info: " & ex.Message, 0, False, "")
            NotifyRequestApplicant(Request, eRNBLResult.API_ERROR)
        End Try
    End Sub

#End Region

#End Region

#Region "Handle Controller Events "

    ''' <summary>
    ''' These handlers pass manager notifications on as this class's events with the same arguments.
    ''' Only the cache-clearing and signature handlers instead call back into the house's manager.
    ''' </summary>
    Private Sub ControllerShowNotificationEventHandler(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal TokenID As String, ByVal NotificationMessage As String, ByVal NotificationType As eNotificationType)
        RaiseEvent ShowNotification(HouseNumber, RoomNumber, TokenID, NotificationMessage, NotificationType)
    End Sub

    Private Sub ControllerAlarmsChangedEventHandler(HouseNumber As Integer, RoomNumber As Integer, ByVal Alarms As List(Of AlarmData))
        RaiseEvent AlarmsChanged(HouseNumber, RoomNumber, Alarms)
    End Sub

    Private Sub ControllerSystemLockedOKEventHandler(HouseNumber As Integer, RoomNumber As Integer, Result As Boolean)
        RaiseEvent SystemLockedOK(HouseNumber, RoomNumber, Result)
    End Sub

    Private Sub ControllerLockedEventHandler(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, Result As Boolean)
        RaiseEvent ISControllerLocked(HouseNumber, RoomNumber, Result)
    End Sub

    Private Sub ControllerSystemUnLockedOKEventHandler(HouseNumber As Integer, RoomNumber As Integer, Result As Boolean)
        RaiseEvent SystemUnLockedOK(HouseNumber, RoomNumber, Result)
    End Sub

    Private Sub ControllerSwitchesChangedEventHandler(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal Switches As List(Of clsSwitchInfo))
        RaiseEvent SwitchesChanged(HouseNumber, RoomNumber, Switches)
    End Sub

    Private Sub ControllerUnitsChangedEventHandler(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal Units As clsUnits)
        RaiseEvent UnitsChanged(HouseNumber, RoomNumber, Units)
    End Sub

    Private Sub ControllerOverviewStatusUpdatedEventHandler(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal OverviewStatus As clsOverviewStatus)
        RaiseEvent OverviewStatusUpdated(HouseNumber, RoomNumber, OverviewStatus)
    End Sub

    Private Sub ControllerTempReminderStatusShowEventHandler(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal TempReminderMsg As clsTempReminderStatus)
        RaiseEvent TempReminderMessage(HouseNumber, RoomNumber, TempReminderMsg)
    End Sub

    Private Sub ControllerWarningStatusShowEventHandler(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal WarningMsg As clsWarningStatus)
        RaiseEvent WarningMessage(HouseNumber, RoomNumber, WarningMsg)
    End Sub

    ''' <summary>
    ''' Send-to-all status is reported per house only, with no room number.
    ''' </summary>
    Private Sub ControllerSendToAllStatusEventHandler(ByVal HouseNumber As Integer, ByVal Result As eRNBLResult, ByVal ErrMsg As String)
        RaiseEvent SendToAllStatus(HouseNumber, Result, ErrMsg)
    End Sub

    ''' <summary>
    ''' Routes the saved DataSet back to the same house's manager so menus affected by the saved
    ''' table are cleared from its cache.
    ''' </summary>
    Private Sub ControllerClearTableFromCacheEventHandler(ByVal HouseNumber As Integer, ByVal TokenID As String, ByVal MenuID As Integer, ByVal SavedDataSet As DataSet)
        dicControllerManagers(HouseNumber).ClearTableAffectedMenusFromCache(HouseNumber, TokenID, MenuID, SavedDataSet)
    End Sub

    ''' <summary>
    ''' After a send-to-all, the house's manager checks the signature for the original request.
    ''' </summary>
    Private Sub ControllerCheckSignatureAfterSendToAllEventHandler(ByVal HouseNumber As Integer, ByVal Request As clsRNBLEngine.RNBLRequest)
        dicControllerManagers(HouseNumber).CheckSignature(Request)
    End Sub

    Private Sub ControllerMenuUpdatedEventHandler(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal Menu As cMenu)
        RaiseEvent MenuUpdated(HouseNumber, RoomNumber, Menu)
    End Sub

    Private Sub ControllerTableEditModeEndedEventHandler(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal TokenID As String, ByVal TableID As Integer)
        RaiseEvent TableEditModeEnded(HouseNumber, RoomNumber, TokenID, TableID)
    End Sub

#End Region

End Class
