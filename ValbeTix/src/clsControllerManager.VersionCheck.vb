' Drives the initialization steps for one controller manager: reading the controller's version,
' checking it against the supported types and versions, loading command data and the main screen
' object, checking the password, and loading the configuration and layout. The steps record their
' outcome in m_enumInitControllerProcessState and report progress through EventManagerObj as
' clsHouseScan Update_ScanProgress events, so that field is the state these steps share.
' GetControllerVersion calls CheckForSupportedVersion itself after a successful read, while the
' other steps are separate methods. The event region holds protected On helpers that raise the
' class's events with the arguments they receive, plus a handler that relays table edit mode
' endings.
#Region " Imports "

Option Explicit On
Imports DalnoMex
Imports Newtonsoft
Imports Newtonsoft.Json

#End Region

Partial Public Class clsControllerManager : Implements IDisposable
#Region " Declarations "

#End Region


#Region " Events "

#Region " Table Manager "

    ''' <summary>
    ''' Raised either by the private relay handler below, with this manager's own controller and
    ''' room numbers, or by the protected On method, with caller-chosen numbers.
    ''' </summary>
    Friend Event TableEditModeEnded As TableEditModeEndedEventHandler

    ''' <summary>
    ''' Relay for table edit mode endings that arrive with only a token and a table; it adds
    ''' m_intControllerNumber and RoomNumber before raising TableEditModeEnded, so listeners receive
    ''' the controller and room as well.
    ''' </summary>
    Private Sub TableEditModeEventHandler(ByVal TokenID As String, ByVal TableID As Integer)
        RaiseEvent TableEditModeEnded(m_intControllerNumber, RoomNumber, TokenID, TableID)
    End Sub

    ''' <summary>
    ''' Raises TableEditModeEnded with the numbers passed in rather than this instance's own, unlike
    ''' TableEditModeEventHandler.
    ''' </summary>
    Protected Sub OnTableEditModeEventHandler(ByVal ControllerNumber As Integer, ByVal RoomNumber As Integer, ByVal TokenID As String, ByVal TableID As Integer)

        RaiseEvent TableEditModeEnded(ControllerNumber, RoomNumber, TokenID, TableID)

    End Sub


#End Region

#Region " Raise Events "


    ''' <summary>
    ''' The On helpers in this region raise their event with their arguments unchanged, adding and
    ''' checking nothing.
    ''' </summary>
    Protected Sub OnShowNotification(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal TokenID As String, ByVal NotificationMessage As String, ByVal NotificationType As eNotificationType)

        RaiseEvent ShowNotification(HouseNumber, RoomNumber, TokenID, NotificationMessage, NotificationType)

    End Sub

    Protected Sub OnAlarmsChanged(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal Alarms As List(Of AlarmData))
        RaiseEvent AlarmsChanged(HouseNumber, RoomNumber, Alarms)
    End Sub

    Friend Event SwitchesChanged As SwitchesChangedEventHandler

    Protected Sub OnSwitchesChanged(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal Switches As List(Of clsSwitchInfo))
        RaiseEvent SwitchesChanged(HouseNumber, RoomNumber, Switches)
    End Sub

    Protected Sub OnOverviewStatusUpdated(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal OverviewStatus As clsOverviewStatus)
        RaiseEvent OverviewStatusUpdated(HouseNumber, RoomNumber, OverviewStatus)
    End Sub
    Protected Sub OnTempReminderMessage(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal OverviewStatus As clsTempReminderStatus)
        RaiseEvent TempReminderMessage(HouseNumber, RoomNumber, OverviewStatus)
    End Sub
    Protected Sub OnWarningMessage(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal OverviewStatus As clsWarningStatus)
        RaiseEvent WarningMessage(HouseNumber, RoomNumber, OverviewStatus)
    End Sub

    Protected Sub OnSendToAllStatus(ByVal HouseNumber As Integer, ByVal Result As eRNBLResult, ByVal ErrMsg As String)
        RaiseEvent SendToAllStatus(HouseNumber, Result, ErrMsg)
    End Sub

    Protected Sub OnClearTableFromCache(ByVal HouseNumber As Integer, ByVal TokenID As String, ByVal MenuID As Integer, ByVal SavedDataSet As DataSet)

        RaiseEvent ClearTableFromCache(HouseNumber, TokenID, MenuID, SavedDataSet)

    End Sub

    Protected Sub OnCheckSignatureAfterSendToAll(ByVal HouseNumber As Integer, ByVal Request As Object)

        ' Request is cast to clsRNBLEngine.RNBLRequest before raising; a Nothing request passes
        ' through as Nothing, while an object of any other type throws InvalidCastException here
        ' instead of reaching listeners.
        RaiseEvent CheckSignatureAfterSendToAll(HouseNumber, CType(Request, clsRNBLEngine.RNBLRequest))

    End Sub
    Friend Event SystemLockedOK As SystemLockedOKEventHandler
    Protected Sub OnSystemLockedOK(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal Result As Boolean)
        RaiseEvent SystemLockedOK(HouseNumber, RoomNumber, Result)
    End Sub

    Friend Event SystemUnLockedOK As SystemUnLockedOKEventHandler
    Protected Sub OnSystemUnLockedOK(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal Result As Boolean)
        RaiseEvent SystemUnLockedOK(HouseNumber, RoomNumber, Result)
    End Sub


    Protected Sub OnMenuUpdated(ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal Menu As cMenu)
        RaiseEvent MenuUpdated(HouseNumber, RoomNumber, Menu)
    End Sub


    Friend Event ControllerLocked As ControllerLockedEventHandler

#End Region

#End Region

#Region " Properties "

#End Region

#Region " Methods "

    ''' <summary>
    ''' Reads the version once per call; NumberOfAttempt is a retry counter that belongs to the
    ''' caller and is updated by reference. Trace for a non-modem failure: entering with 2 logs
    ''' attempt 1 and leaves 1; entering with 1 logs attempt 2, drops to 0 and is reset to 2 at the
    ''' end; only entering with 0 reaches the final state
    ''' Controller_Info_Fail_Cause_No_Version_read. A modem failure never changes the counter.
    ''' </summary>
    Private Sub GetControllerVersion(ByRef NumberOfAttempt As Integer)
        ' Filled by ReadVersionFromController and read late-bound below, so a missing member fails
        ' only at run time and lands in the Catch.
        Dim objData As Object = Nothing
        Try
            DalnoMex.Utilities.WriteLoggerFile("clsControllerManager", "GetControllerVersion", Me.m_intControllerNumber, 0, "Reading Controller's Version Data.", 0, config_set.DebugSet.LogScanProcess, True, "", False, False, "", False)


            If ReadVersionFromController(objData, Controller) Then
                ' The version fields are narrowed with CShort and CInt; a value outside Short
                ' range throws OverflowException, which the Catch handles like a failed read.
                Controller.SetControllerVersion(CShort(objData.VersoftMajor), CShort(objData.VersoftMinor), CShort(objData.VersoftRevision), CInt(objData.MemoryVersion), CInt(objData.ControllerType))

                ' Basic table preferences are initialized only after the version is stored. The
                ' state is set to Controller_Version_Read before the support check so that the
                ' check can overwrite it with a failure.
                Controller.InitTablePreferencesBasicData()
                m_enumInitControllerProcessState = InitControllerProcessStates.Controller_Version_Read
                CheckForSupportedVersion()
            Else
                ' On a modem link each failure is reported as a retryable
                ' Get_Controller_Version_Fail with a trying-again progress message, without using
                ' up an attempt.
                If m_enumInterfaceConfiguration = eInterfaceConfiguration.MODEM Then
                    EventManagerObj.Raise_Event(clsEventsManager.Events.Update_ScanProgress, New clsHouseScan(m_intControllerNumber, eScanUpdateType.ANALYZE, eScanUpdateResult.FAILED, eScanUpdateMessage.GET_VERSION_HAS_FAILED_TRYING_AGAIN, Controller.CtrlVerMajor.ToString & "." & Controller.CtrlVerMinor.ToString & "." & Controller.CtrlVerRevision.ToString, Controller.ControlType.ToString), 0, Nothing, 0, "GetControllerVersion")
                    m_enumInitControllerProcessState = InitControllerProcessStates.Get_Controller_Version_Fail
                    DalnoMex.Utilities.WriteLoggerFile("clsControllerManager", "GetControllerVersion", 0, 0, "Get Version has failed. Trying to get again the controller version.", 0, True, False, "", False, True, "", False)
                Else
                    'if not succeded and not MODEM
                    If NumberOfAttempt = 0 Then
                        m_enumInitControllerProcessState = InitControllerProcessStates.Controller_Info_Fail_Cause_No_Version_read
                        EventManagerObj.Raise_Event(clsEventsManager.Events.Update_ScanProgress, New clsHouseScan(m_intControllerNumber, eScanUpdateType.ANALYZE, eScanUpdateResult.FAILED, eScanUpdateMessage.UNABLE_TO_READ_CONTROLLER_VERSION, Controller.CtrlVerMajor.ToString & "." & Controller.CtrlVerMinor.ToString & "." & Controller.CtrlVerRevision.ToString, Controller.ControlType.ToString), 0, Nothing, 0, "GetControllerVersion")
                        DalnoMex.Utilities.WriteLoggerFile("clsControllerManager", "GetControllerVersion", 0, 0, "Get Version has failed.", 0, True, False, "", False, True, "", False)
                    Else
                        m_enumInitControllerProcessState = InitControllerProcessStates.Get_Controller_Version_Fail
                        ' 2 - NumberOfAttempt + 1 turns the remaining count into an attempt
                        ' ordinal: 2 remaining gives 1, and 1 remaining gives 2.
                        DalnoMex.Utilities.WriteLoggerFile("clsControllerManager", "GetControllerVersion", 0, 0, "Get Version has failed. Attempt Number: " & (2 - NumberOfAttempt + 1).ToString, 0, True, False, "", False, True, "", False)
                        NumberOfAttempt -= 1
                    End If
                End If
            End If

        Catch ex As Exception
            ' An exception follows the same counting as a non-modem failed read, on any interface,
            ' but logs the exception text through WriteErrorToFile only when the counter is
            ' already zero.
            If NumberOfAttempt = 0 Then
                DalnoMex.Utilities.WriteErrorToFile("clsControllerManager", "GetControllerVersion", CByte(m_intControllerNumber), 0, "Failed to get controller's version: " & ex.ToString)

                m_enumInitControllerProcessState = InitControllerProcessStates.Controller_Info_Fail_Cause_No_Version_read
                EventManagerObj.Raise_Event(clsEventsManager.Events.Update_ScanProgress, New clsHouseScan(m_intControllerNumber, eScanUpdateType.ANALYZE, eScanUpdateResult.FAILED, eScanUpdateMessage.UNABLE_TO_READ_CONTROLLER_VERSION, Controller.CtrlVerMajor.ToString & "." & Controller.CtrlVerMinor.ToString & "." & Controller.CtrlVerRevision.ToString, Controller.ControlType.ToString), 0, Nothing, 0, "GetControllerVersion")
            Else
                m_enumInitControllerProcessState = InitControllerProcessStates.Get_Controller_Version_Fail
                DalnoMex.Utilities.WriteLoggerFile("clsControllerManager", "GetControllerVersion", 0, 0, "Get Version has failed. Attempt Number: " & (2 - NumberOfAttempt + 1).ToString, 0, True, False, "", False, True, "", False)
                NumberOfAttempt -= 1
            End If
        End Try

        ' A counter at zero is restored to 2 here, so the caller's variable is never left at zero
        ' after this call.
        If NumberOfAttempt = 0 Then
            NumberOfAttempt = 2
        End If
        ' objData is released after both the success and the failure paths.
        DalnoMex.Utilities.DisposeObject(objData)
    End Sub

    ''' <summary>
    ''' Sets a failure state only for unsupported controllers; a supported one leaves the state
    ''' untouched. A controller is supported if it is one of the listed types, a Platinum-family
    ''' controller at 5.12.9 or later within majors 5 to 7 or with any major above 7, or an
    ''' AC-family controller at 7.2 or later. Examples: Platinum 5.12.9 passes, 5.12.8 fails, 6.13.0
    ''' passes and 4.x fails; AC 7.1 fails, while 7.2 and 8.0 pass.
    ''' </summary>
    Private Sub CheckForSupportedVersion()

        If Not (Controller.ControlType = ControllerType.AC2000 OrElse _
        Controller.ControlType = ControllerType.SmartOne OrElse _
        Controller.ControlType = ControllerType.Rsw2 OrElse Controller.ControlType = ControllerType.SMART OrElse Controller.ControlType = ControllerType.IRRIGATION OrElse _
        Controller.ControlType = ControllerType.Broiler2000 OrElse _
        Controller.ControlType = ControllerType.Broiler2000XL OrElse _
        Controller.ControlType = ControllerType.Broiler2000XLS OrElse _
        (DalnoMex.Utilities.IsPLatinumFamily(Controller.ControlType) AndAlso Controller.CtrlVerMajor > 7) OrElse _
        (DalnoMex.Utilities.IsPLatinumFamily(Controller.ControlType) AndAlso (Controller.CtrlVerMajor = 5) And Controller.CtrlVerMinor > 12) OrElse _
        (DalnoMex.Utilities.IsPLatinumFamily(Controller.ControlType) AndAlso (Controller.CtrlVerMajor = 5) And Controller.CtrlVerMinor = 12 And Controller.CtrlVerRevision >= 9) OrElse _
        (DalnoMex.Utilities.IsPLatinumFamily(Controller.ControlType) AndAlso (Controller.CtrlVerMajor = 6) And Controller.CtrlVerMinor > 12) OrElse _
        (DalnoMex.Utilities.IsPLatinumFamily(Controller.ControlType) AndAlso (Controller.CtrlVerMajor = 6) And Controller.CtrlVerMinor = 12 And Controller.CtrlVerRevision >= 9) OrElse _
        (DalnoMex.Utilities.IsPLatinumFamily(Controller.ControlType) AndAlso (Controller.CtrlVerMajor = 7) And Controller.CtrlVerMinor > 12) OrElse _
        (DalnoMex.Utilities.IsPLatinumFamily(Controller.ControlType) AndAlso (Controller.CtrlVerMajor = 7) And Controller.CtrlVerMinor = 12 And Controller.CtrlVerRevision >= 9) OrElse _
        (DalnoMex.Utilities.IsACFamily(Controller.ControlType) AndAlso (Controller.CtrlVerMajor > 7 OrElse (Controller.CtrlVerMajor = 7 And Controller.CtrlVerMinor >= 2)))) Then

            ' SmartDairy and Broiler2000 are exempt from the not-supported report. Broiler2000
            ' already passes the list above, so only an unsupported SmartDairy reaches the
            ' exemption, and it keeps the earlier state, which is Controller_Version_Read when
            ' reached from GetControllerVersion.
            If (Not Controller.ControlType = ControllerType.Broiler2000) AndAlso (Not Controller.ControlType = ControllerType.SmartDairy) Then
                m_enumInitControllerProcessState = InitControllerProcessStates.Controller_Info_Fail_Cause_No_Version_read
                EventManagerObj.Raise_Event(clsEventsManager.Events.Update_ScanProgress, New clsHouseScan(m_intControllerNumber, eScanUpdateType.ANALYZE, eScanUpdateResult.NOT_SUPPORTED, eScanUpdateMessage.CONTROLLER_VERSION_IS_NOT_SUPPORTED, Controller.CtrlVerMajor.ToString & "." & Controller.CtrlVerMinor.ToString & "." & Controller.CtrlVerRevision.ToString, Controller.ControlType.ToString), 0, Nothing, 0, "CheckForSupportedVersion")
            End If
        End If

    End Sub


    ''' <summary>
    ''' Marks the controller as web-based for every interface except MODEM, then loads its command
    ''' data and creates the main screen object only if that load succeeds. Either failure sets
    ''' Controller_Info_Fail_Cause_No_Version_read and reports UNABLE_TO_READ_CONTROLLER_VERSION,
    ''' while success reports PASSED and sets Controller_Info_Succeded. The version text in each
    ''' report is read from Controller, not from control.
    ''' </summary>
    Private Sub InitController(ByRef control As cController)
        If m_enumInterfaceConfiguration = eInterfaceConfiguration.MODEM Then
            control.IsWeb = False
        Else
            control.IsWeb = True
        End If

        If Not control.LoadControllerCommandsData() Then
            m_enumInitControllerProcessState = InitControllerProcessStates.Controller_Info_Fail_Cause_No_Version_read
            EventManagerObj.Raise_Event(clsEventsManager.Events.Update_ScanProgress, New clsHouseScan(m_intControllerNumber, eScanUpdateType.ANALYZE, eScanUpdateResult.FAILED, eScanUpdateMessage.UNABLE_TO_READ_CONTROLLER_VERSION, Controller.CtrlVerMajor.ToString & "." & Controller.CtrlVerMinor.ToString & "." & Controller.CtrlVerRevision.ToString, Controller.ControlType.ToString), 0, Nothing, 0, "InitController")
            DalnoMex.Utilities.WriteLoggerFile("clsControllerManager", "InitController", 0, 0, "Load Controller Commands Data file failed.", 0, True, False, "", False, True, "", False)
        Else
            control.CreateMainScreenObject()
            ' Success is read from IsMainScreenObjectCreated after the call rather than from the
            ' call itself.
            If control.IsMainScreenObjectCreated = False Then
                m_enumInitControllerProcessState = InitControllerProcessStates.Controller_Info_Fail_Cause_No_Version_read
                EventManagerObj.Raise_Event(clsEventsManager.Events.Update_ScanProgress, New clsHouseScan(m_intControllerNumber, eScanUpdateType.ANALYZE, eScanUpdateResult.FAILED, eScanUpdateMessage.UNABLE_TO_READ_CONTROLLER_VERSION, Controller.CtrlVerMajor.ToString & "." & Controller.CtrlVerMinor.ToString & "." & Controller.CtrlVerRevision.ToString, Controller.ControlType.ToString), 0, Nothing, 0, "InitController")
                DalnoMex.Utilities.WriteLoggerFile("clsControllerManager", "InitController", 0, 0, "Failed to create main screen object.", 0, True, False, "", False, True, "", False)
            Else
                EventManagerObj.Raise_Event(clsEventsManager.Events.Update_ScanProgress, New clsHouseScan(m_intControllerNumber, eScanUpdateType.ANALYZE, eScanUpdateResult.PASSED, eScanUpdateMessage.None, Controller.CtrlVerMajor.ToString & "." & Controller.CtrlVerMinor.ToString & "." & Controller.CtrlVerRevision.ToString, Controller.ControlType.ToString), 0, Nothing, 0, "InitController")
                m_enumInitControllerProcessState = InitControllerProcessStates.Controller_Info_Succeded
            End If
        End If

    End Sub

    ''' <summary>
    ''' Checks the controller password with CheckPassword(False). A false result and an exception
    ''' both set the failure state, report LOADING_PASSWORD_FAILED and write an error entry; only
    ''' the exception path includes the exception text.
    ''' </summary>
    Private Sub CheckControllerPassword()

        Try


            If Controller.CheckPassword(False) Then
                ' Password was loaded
                m_enumInitControllerProcessState = InitControllerProcessStates.Controller_Info_Succeded
            Else
                ' Password was not loaded.
                m_enumInitControllerProcessState = InitControllerProcessStates.Controller_Info_Fail_Cause_No_Version_read
                EventManagerObj.Raise_Event(clsEventsManager.Events.Update_ScanProgress, New clsHouseScan(m_intControllerNumber, eScanUpdateType.ANALYZE, eScanUpdateResult.FAILED, eScanUpdateMessage.LOADING_PASSWORD_FAILED, Controller.CtrlVerMajor.ToString & "." & Controller.CtrlVerMinor.ToString & "." & Controller.CtrlVerRevision.ToString, Controller.ControlType.ToString), 0, Nothing, 0, "CheckControllerPassword")
                DalnoMex.Utilities.WriteErrorToFile("clsControllerManager", "CheckControllerPassword", CByte(m_intControllerNumber), 0, "Fail to read password From the controller")
            End If
        Catch ex As Exception
            DalnoMex.Utilities.WriteErrorToFile("clsControllerManager", "CheckControllerPassword", CByte(m_intControllerNumber), 0, ex.ToString)
            ' Password was not loaded.
            m_enumInitControllerProcessState = InitControllerProcessStates.Controller_Info_Fail_Cause_No_Version_read
            EventManagerObj.Raise_Event(clsEventsManager.Events.Update_ScanProgress, New clsHouseScan(m_intControllerNumber, eScanUpdateType.ANALYZE, eScanUpdateResult.FAILED, eScanUpdateMessage.LOADING_PASSWORD_FAILED, Controller.CtrlVerMajor.ToString & "." & Controller.CtrlVerMinor.ToString & "." & Controller.CtrlVerRevision.ToString, Controller.ControlType.ToString), 0, Nothing, 0, "CheckControllerPassword")
        End Try

        ' Runs after the Try, so on a TOUCH interface with SkipPasswordCheck set it overrides any
        ' failure state with Controller_Info_Succeded, even when a failure progress event has
        ' already been raised. And evaluates both sides, so config_set.TouchSet is read on every
        ' interface.
        If m_enumInterfaceConfiguration = eInterfaceConfiguration.TOUCH And config_set.TouchSet.SkipPasswordCheck = True Then
            m_enumInitControllerProcessState = InitControllerProcessStates.Controller_Info_Succeded
        End If

    End Sub

    ''' <summary>
    ''' Runs the loading steps in a fixed order: save device definitions, initialize special
    ''' members, set default units, initiate table preferences, read extra configuration, build main
    ''' screen table data, assign group names, then load the layout. Any exception from these steps,
    ''' including the one thrown for a failed layout, lands in the Catch, which sets
    ''' Controller_Info_Fail_Cause_No_Version_read and reports
    ''' LOADING_CONTROLLERS_CONFIG_FAILED_ON_SUCCEDED.
    ''' </summary>
    Private Sub LoadControllerSucceded()

        Try
            Controller.SaveDevicesDefintion()
            ' Init special members in the controller
            Controller.InitControlerSpecailMembers()
            'Must set default units for devices before getting the table preferences
            If m_enumInterfaceConfiguration = eInterfaceConfiguration.VELVONO_NET Then
                ' Default units are set only for VELVONO_NET. Other configurations go straight to
                ' table preferences.
                Controller.SetDefaultUnits()
            End If
            Controller.InitiateTablePreferences()
            Controller.ReadControllerExtraConfigurationData()

            Controller.InitMainScreenTableData()
            Controller.SetGroupNameToDevices()


            ' The table manager is attached and the ready state is set only after the layout
            ' loads. A failed layout clears m_boolSuccessfulyLoadedController and throws so that
            ' the Catch reports it, while an exception from an earlier step leaves that flag as it
            ' was.
            If Controller.LoadControllerLayout() = True Then
                Controller.CacheTableManager = m_objTablesManager
                m_enumInitControllerProcessState = InitControllerProcessStates.Controller_Load_Notify_Gateway_Controller_Is_Ready

                ' Combines the basic and extended controller info into the payload for the
                ' gateway-ready notification.
                Dim ctrInfoEx As New DalnoMex.ExtandControllerInfo(Controller.ControllerInfo, Controller.ExtendedControllerInfo)

                m_boolSuccessfulyLoadedController = True
                ' Room controllers are marked as loaded but do not notify the gateway.
                If Not IsRoom Then
                    EventManagerObj.Raise_Event(clsEventsManager.Events.Notify_Gateway_Controller_Is_Ready, ctrInfoEx, 0, Nothing, 0, "LoadControllerSucceded")
                End If
            Else
                m_boolSuccessfulyLoadedController = False
                Throw (New Exception("Failed To Load Layout"))
            End If

            ' Reached only when the layout has loaded, because a failed layout throws before this
            ' line. The PASSED report for LOAD_CONTROLLER_CONFIG follows the gateway notification.
            EventManagerObj.Raise_Event(clsEventsManager.Events.Update_ScanProgress, New clsHouseScan(m_intControllerNumber, eScanUpdateType.LOAD_CONTROLLER_CONFIG, eScanUpdateResult.PASSED, eScanUpdateMessage.None, String.Empty, ""), 0, Nothing, 0, "LoadControllerSucceded")
        Catch ex As Exception
            m_enumInitControllerProcessState = InitControllerProcessStates.Controller_Info_Fail_Cause_No_Version_read

            EventManagerObj.Raise_Event(clsEventsManager.Events.Update_ScanProgress, New clsHouseScan(m_intControllerNumber, eScanUpdateType.LOAD_CONTROLLER_CONFIG, eScanUpdateResult.FAILED, eScanUpdateMessage.LOADING_CONTROLLERS_CONFIG_FAILED_ON_SUCCEDED, String.Empty, ""), 0, Nothing, 0, "LoadControllerSucceded")

            DalnoMex.Utilities.WriteErrorToFile("clsControllerManager", "LoadControllerSucceded", CByte(m_intControllerNumber), 0, ex.ToString)
        End Try
    End Sub

#End Region

End Class
