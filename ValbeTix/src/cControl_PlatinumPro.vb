' Adapts one Platinum Pro controller to the shared controller base: it exposes signatures, units,
' house state and alarms, and it runs the main-screen polling cycle. Each exchange with the
' controller uses a table object. A read calls InitializeTable, then ReadData, then
' CopyData(FROM_METHOD_RETURN). A write reads the table first, then calls CopyData(TO_CONTROLLER)
' and TransmitData. CreateMainScreenObject and DefaultMainScreen must run before either
' ReadAndDisplay method, because both methods use the screen objects and the parameters manager
' without checking for Nothing. The polling methods return MainScreenTableReadProcessStates codes
' so the caller can choose between a full reload, a retry, a forced main-screen read or a plain
' grid refresh.
Imports VelvonoAlarmAndMainScreenLib
Imports VelvonoNetworkLib.NetworkLib
Imports VelvonoNetworkLib
Imports DalnoMex
Imports DalnoMex.Utilities
Imports System.ComponentModel
Imports SolnoLio
Imports PlatinumPro
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Communication

Partial Friend Class cControl_PlatinumPro
    Inherits BasePlatinumController


    Private Const NULL_EMPTY_VAL As Integer = -255

    Private m_objTablesFactory As PlatinumProTableFactory
    Private m_objConfigurator As ControllerConfiguration.clsControllerConfiguratorManager
    Private m_objProgramConfigData As cProgramConfigData

    ''' <summary>
    ''' One inner list per device, holding that device's names in each language.
    ''' </summary>
    Private m_listObjDevicesMultiLanguageNames As New List(Of List(Of String))
    Private m_objMain_Screen As DashBoard
    Private m_objFastMain_Screen As FastMainScreen
    Private m_objOverview_Screen As Object
    ''' <summary>
    ''' Maps menu titles to card kinds; Dictionary.Add throws on a repeated key, so each title may
    ''' appear only once, but several titles may share a kind (four map to ANALOG_SERIES).
    ''' </summary>
    Private m_listenumCardsTypeMenus As New Dictionary(Of String, CARD_KIND)
    Private m_strSignatureChangeInfo As String
    ''' <summary>
    ''' Read by ReadAndDisplayMainScreenData only after ReadMainScreenTable returns False, to pick
    ''' which failure state to report.
    ''' </summary>
    Private m_enumMainScreenReadResult As Communication.ProtocolError
    Private m_listStrHistoryViewItems As List(Of String)
    Public password As PlatinumPro.Password
    Private m_listStrRelatedTablesObjectNames As List(Of String)
    Private m_objDevicesGroupsDefinition As DevicesGroup
    Private m_objTimeAndGrowthDay As TimeAndGrowthDay
    Private m_objActiveAlarms As PlatinumPro.ActiveAlarm
    Public m_boolIsSwitchChanged As Boolean = False
    Public m_boolIsTempReminder As Boolean = False
    Public m_boolIsWarning As Boolean = True
    Private m_objStatusBar As Object
    ''' <summary>
    ''' Backs SignatureChanged, which GetSignatureChangeFromStatusBar returns.
    ''' </summary>
    Private m_boolSignatureChanged As Boolean = False
    Private m_objOverviewStatusLock As Object
    Private Shadows AmmoniaLevel As String
    Private Shadows Ammonia_Treatment As String



    ''' <summary>
    ''' Builds the table-preferences initiator from the communication assembly, fills the card menu
    ''' map and wires CreateTableObject as the delegate the base uses to create table objects.
    ''' </summary>
    Public Sub New(_objCommincationMessageAssembly As Object)
        MyBase.New(_objCommincationMessageAssembly)
        m_objTablesPreferencesInitiator = New PP_ProTablesPreferencesInitiatorObj(_objCommincationMessageAssembly)
        m_listenumCardsTypeMenus.Add("Analog Output", CARD_KIND.ANALOG_OUTPUT)
        m_listenumCardsTypeMenus.Add("Analog Sensors", CARD_KIND.ANALOG_INPUT)
        m_listenumCardsTypeMenus.Add("Digital Sensors", CARD_KIND.DIGITAL_INPUT)
        m_listenumCardsTypeMenus.Add("Relay Layout", CARD_KIND.DIGITAL_OUTPUT)
        m_listenumCardsTypeMenus.Add("Scale Layout", CARD_KIND.ANALOG_SERIES)
        m_listenumCardsTypeMenus.Add("Silo/Auger Layout", CARD_KIND.ANALOG_SERIES)
        m_listenumCardsTypeMenus.Add("Scale Test", CARD_KIND.ANALOG_SERIES)
        m_listenumCardsTypeMenus.Add("Scale Calibration", CARD_KIND.ANALOG_SERIES)
        ' ReDim with upper bound 3 gives four elements, indexes 0 through 3.
        ReDim m_arraySngTotalFeedInventory(3)
        m_boolSupportSignatureBL = True
        m_objFuncCreateReferenceToTableObject = AddressOf CreateTableObject
        m_objActiveAlarms = New PlatinumPro.ActiveAlarm
        m_objOverviewStatusLock = New Object
        ' Twelve fixed row names, four each for the Extra_System, Light and Nest groups.
        m_listOfUnUsedMainScreenRows = New String() {"Extra_System_1", "Extra_System_2", "Extra_System_3", "Extra_System_4", "Light_1", "Light_2", "Light_3", "Light_4", "Nest_1", "Nest_2", "Nest_3", "Nest_4"}
        IsSupportHistoryDatabase = True
    End Sub

    Public Overrides ReadOnly Property IsEmergencyCardsInstalled As Boolean
        Get
            ' True for one or more emergency cards; throws NullReferenceException if
            ' m_objConfigurator has not been assigned.
            Return m_objConfigurator.TotalEmergencyCard > 0
        End Get
    End Property


    Friend Overrides ReadOnly Property ControllerSignatureChanged() As Boolean
        Get
            Return m_objConfigurator.SignatureHasChanged()
        End Get
    End Property

    Friend Overrides ReadOnly Property ControllerSystemSignatureChanged() As Boolean
        Get
            ' The system and program checks pass their own signature type and their own property
            ' name to the configurator; the plain check above passes no arguments.
            Return m_objConfigurator.SignatureHasChanged(SignatureType.SYSTEM_SIGNATURE, "ControllerSystemSignatureChanged")
        End Get
    End Property
    Friend Overrides ReadOnly Property ControllerProgramSignatureChanged() As Boolean
        Get
            Return m_objConfigurator.SignatureHasChanged(SignatureType.PROGRAM_SIGNATURE, "ControllerProgramSignatureChanged")
        End Get
    End Property


    Public Overrides ReadOnly Property EmptyHouse As YES_NO
        Get
            ' With no program config loaded this reports NO instead of throwing;
            ' ExtendedControllerInfo and LevelControl have no such guard.
            If m_objProgramConfigData Is Nothing Then Return YES_NO.NO
            Return m_objProgramConfigData.EmptyHouseMode
        End Get
    End Property

    Public Overrides ReadOnly Property MainScreen As Object
        Get
            Return m_objMain_Screen
        End Get
    End Property

    Public Overrides ReadOnly Property CTime As String
        Get
            ' Throws if CreateMainScreenObject has not yet created the dashboard.
            Return m_objMain_Screen.Time
        End Get
    End Property

    Public Overrides ReadOnly Property FastMainScreen As Object
        Get
            Return m_objFastMain_Screen
        End Get
    End Property

    Public Overrides ReadOnly Property ExtendedControllerInfo() As ExtandControllerInfo
        Get
            ' Each unit code from the program config is turned into a language key through its own
            ' Utilities lookup, so all six units come from one config snapshot.
            Return New ExtandControllerInfo With
                {
                    .strCapcityUnit = Utilities.LANG_KEY_CAPACITY_UNITS(m_objProgramConfigData.CapacityUnit),
                    .strLengthUnit = Utilities.LANG_KEY_METRIC_NONE_METRIC(m_objProgramConfigData.LengthUnit),
                    .strPressureUnit = Utilities.LANG_KEY_PRESSURE_UNIT(m_objProgramConfigData.PressureUnit),
                    .strTemperatureUnit = Utilities.LANG_KEY_TEMP_UNITS(m_objProgramConfigData.TemperatureUnit),
                    .strWeightUnit = Utilities.LANG_KEY_WEIGHT_UNIT(m_objProgramConfigData.WeightUnit),
                    .strVolumeUnit = Utilities.LANG_KEY_VOLUME_UNIT(m_objProgramConfigData.VolumeUnit)
                }
        End Get
    End Property

    Protected Overrides Property LevelControl As LevelControl
        Get
            Return m_objProgramConfigData.LevelControl
        End Get
        Set(ByVal value As LevelControl)
            m_objProgramConfigData.LevelControl = value
        End Set
    End Property

    Public Overrides ReadOnly Property ActiveAlarms() As Object
        Get
            Return m_objActiveAlarms
        End Get
    End Property

    Public Overrides ReadOnly Property HouseBroodingMode As Byte
        Get
            ' EmptyHouse is evaluated up to twice: Yes gives 4, Maintenance gives 7, and any other
            ' value falls through to the brooding status read from the dashboard.
            If EmptyHouse = YES_NO.Yes Then
                Return 4
            ElseIf EmptyHouse = YES_NO.Maintenance Then
                Return 7
            Else
                Return m_objMain_Screen.HouseBroodingStatus
            End If
        End Get
    End Property

    Protected Overrides ReadOnly Property MetadataType As DataLoadingType
        Get
            Return DataLoadingType.RESOURCES
        End Get
    End Property

    Protected Property SignatureChanged As Boolean
        Get
            Return m_boolSignatureChanged
        End Get
        Set(ByVal value As Boolean)
            m_boolSignatureChanged = value
        End Set
    End Property



    Public Overrides ReadOnly Property IsBreeder As Boolean
        Get
            ' Four controller types count as breeder variants; every other type gives False.
            Select Case m_enumControllerType
                Case ControllerType.BREEDER, ControllerType.BREEDER_EGG_COMPUTER, ControllerType.NURSERY_BROODER_FARROWING, ControllerType.NURSERY_BROODER_FARROWING_MONO
                    Return True
            End Select
            Return False
        End Get
    End Property

    Public Overrides Function ReadMenusSignaturesFromController(ByRef Signatures As TablesSignatures) As Boolean
        Try
            ' Reuses the existing signatures table if there is one, so the reference handed back
            ' through Signatures stays the same object on later calls.
            m_objTablesSignatures = IIf(m_objTablesSignatures Is Nothing, New PlatinumTablesSignatures, m_objTablesSignatures)
            m_objTablesSignatures.InitializeTable(m_objTablesPreferencesInitiator, Nothing)
            WriteLoggerFile("PlatinumPro", "ReadMenusSignaturesFromController", m_intControllerNumber, m_objTablesSignatures.TableCmd, "Read All Tables Signature From Controller", 0, True)
            ' Index 0 requests the whole signatures table; the ByRef output is set only after the
            ' data has been copied into the object, and every failure path leaves it untouched.
            If m_objTablesSignatures.ReadData(m_intControllerNumber, 0) Then
                m_objTablesSignatures.CopyData(DataDirection.FROM_METHOD_RETURN)
                Signatures = m_objTablesSignatures
                Return True
            End If
            WriteErrorToFile("PlatinumPro", "ReadMenusSignaturesFromController", m_intControllerNumber, m_objTablesSignatures.TableCmd, "Failed reading table from controller.")
            Return False
        Catch ex As Exception
            WriteErrorToFile("PlatinumPro", "ReadMenusSignaturesFromController", m_intControllerNumber, 0, ex.ToString)
            Return False
        End Try
    End Function

    Friend Overrides Sub BoomButtonClick()
        ' Declared As Object, so the table calls below are late-bound; only a read is done, and
        ' the click is logged only when that read succeeds.
        Dim objFeedInventory As Object = New FeedInventoryNew
        objFeedInventory.InitializeTable(m_objTablesPreferencesInitiator)
        If objFeedInventory.ReadData(m_intControllerNumber, 0) <> False Then
            objFeedInventory.CopyData(DataDirection.FROM_METHOD_RETURN)
            WriteLoggerFile("PlatinumPro", "BoomButtonClick", m_intControllerNumber, Nothing, "BOOM BUTTON is Clicked !!!")
        End If
    End Sub

    Friend Overrides Sub ConfirmTempReminder()
        Dim objTempReminder As New TempReminder
        objTempReminder.InitializeTable(m_objTablesPreferencesInitiator, Nothing)
        ' The return value of GetCommandSize is ignored here, whereas ReadActiveAlarms needs it to
        ' be True before reading.
        GetCommandSize(objTempReminder)
        If objTempReminder.ReadData(m_intControllerNumber, 0) <> False Then
            ' The table just read is sent back without changes; no field is altered between
            ' ReadData and TransmitData.
            objTempReminder.CopyData(DataDirection.TO_CONTROLLER)
            objTempReminder.TransmitData(m_intControllerNumber, 0)
        End If
    End Sub


    Friend Overrides Sub ConfirmWarning()
        ' Same read-then-send-back sequence as ConfirmTempReminder, applied to the warning table.
        Dim objTempReminder As New WarningReminder
        objTempReminder.InitializeTable(m_objTablesPreferencesInitiator, Nothing)
        GetCommandSize(objTempReminder)
        If objTempReminder.ReadData(m_intControllerNumber, 0) <> False Then
            objTempReminder.CopyData(DataDirection.TO_CONTROLLER)
            objTempReminder.TransmitData(m_intControllerNumber, 0)
        End If
    End Sub

    Friend Overrides Function LogIn(ByVal userName As String, ByVal password As String) As Boolean

        If CheckPassword(False) Then
            ' Spaces are removed so the user name can match an enum member name; Enum.Parse throws
            ' ArgumentException for a name that matches no member, and this method does not catch
            ' it.
            Dim strNewUserName As String = userName.Replace(" ", "")
            ' A stored password of 0 for that level rejects the login before any comparison is
            ' made.
            If control_pass(CType([Enum].Parse(GetType(PasswordLevel), strNewUserName), PasswordLevel)) = 0 Then
                Return False
            ElseIf (control_pass(CType([Enum].Parse(GetType(PasswordLevel), strNewUserName), PasswordLevel)) = password) Then

                Dim objSystemSecurity As New SystemSecurity
                objSystemSecurity.InitializeTable(m_objTablesPreferencesInitiator, Nothing)
                If objSystemSecurity.ReadData(m_intControllerNumber, 0) <> False Then
                    ' The same stripped name is parsed a second time, now as a
                    ' PasswordAuthentication member, so it must exist in both enums.
                    objSystemSecurity.SecurityUsers = CType([Enum].Parse(GetType(PasswordAuthentication), strNewUserName), PasswordAuthentication)
                    objSystemSecurity.CopyData(DataDirection.TO_CONTROLLER)
                    If objSystemSecurity.TransmitData(m_intControllerNumber, 0) Then
                        ' The local current-user level changes only after the controller accepts
                        ' the transmit, so a failed send leaves the local level as it was.
                        m_objTablesPreferencesInitiator.CurrentUserPassword = CType([Enum].Parse(GetType(PasswordLevel), strNewUserName), PasswordLevel)
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function

    Friend Overrides Function GetSignatureChangeFromStatusBar() As Boolean
        Return SignatureChanged
    End Function

    Friend Overrides Function SystemLocked() As Boolean
        ' CheckPassword(True) here and CheckPassword(False) in LogIn are the only difference in
        ' their preconditions; the security table is then read and sent back unchanged.
        If CheckPassword(True) Then
            Dim objSystemSecurity As New SystemSecurity
            objSystemSecurity.InitializeTable(m_objTablesPreferencesInitiator, Nothing)
            If objSystemSecurity.ReadData(m_intControllerNumber, 0) <> False Then
                objSystemSecurity.CopyData(DataDirection.TO_CONTROLLER)
                If objSystemSecurity.TransmitData(m_intControllerNumber, 0) Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    Public Overrides Sub DefaultMainScreen(ByVal objMainScreenParametersManager As clsMainScreenParametersManager)
        ' Stores the manager that both polling methods reset and fill, so this must be called
        ' before polling starts.
        m_objMainScreenParametersManager = objMainScreenParametersManager
    End Sub

    Public Overrides Sub CreateMainScreenObject()
        ' Creates the overview, dashboard, status bar and fast screen together; the polling and
        ' time properties dereference these fields.
        m_objOverview_Screen = New WebOverview
        m_objMain_Screen = New DashBoard
        m_objStatusBar = New StatusBar
        m_objFastMain_Screen = New FastMainScreen
    End Sub


    Public Overrides Function ReadAndDisplayMainScreenData(TableObj As SolnoLio.cTable, SelectedLanguage As Lang) As MainScreenTableReadProcessStates

        ' The first Try covers only the read, so its failures map to read states; the second Try
        ' covers processing, and its failures map to FAIL_TRANSLATE.
        Try

            m_objMain_Screen.CurrentLanguage = SelectedLanguage

            If ReadMainScreenTable() = False Then
                ' A NACK is reported as BL_RETURN, the same state as a signature change; a timeout
                ' has its own state, and every other error becomes FAIL_READ.
                If m_enumMainScreenReadResult = Communication.ProtocolError.ERR_NACK Then
                    WriteErrorToFile("PlatinumPro", "ReadAndDisplayMainScreenData", m_intControllerNumber, Nothing, "Nack Range(H75) received!")
                    Return MainScreenTableReadProcessStates.BL_RETURN
                ElseIf m_enumMainScreenReadResult = Communication.ProtocolError.ERR_TIMEOUT Then
                    WriteErrorToFile("PlatinumPro", "ReadAndDisplayMainScreenData", m_intControllerNumber, Nothing, "Time out waiting for main screen request")
                    Return MainScreenTableReadProcessStates.ERR_TIMEOUT
                Else
                    Return MainScreenTableReadProcessStates.FAIL_READ '' Fail Reading from Controller
                End If
            End If

        Catch ex As Exception
            WriteErrorToFile("PlatinumPro", "ReadAndDisplayMainScreenData", m_intControllerNumber, Nothing, ex.ToString())
            Return MainScreenTableReadProcessStates.FAIL_READ '' Fail Reading from Controller
        End Try

        Try
            ' The info string is cleared just before the log call, so the logged message always
            ' carries an empty info part.
            m_strSignatureChangeInfo = ""
            ' On a signature change the method returns before any parameter is reset or
            ' redisplayed, so the grid keeps its previous values.
            If m_objMain_Screen.SignaturesHasChanged Then
                WriteLoggerFile("PlatinumPro", "ReadAndDisplayMainScreenData", m_intControllerNumber, 0, String.Format("Signature Change Detected! {0} Current Main Screen size: {1}", m_strSignatureChangeInfo, m_objMain_Screen.TableSize), Nothing, True, False, "", False, True, "", True)
                Return MainScreenTableReadProcessStates.BL_RETURN
            End If

            Dim fastMainScreenStatusSignatureChanged As Boolean = m_objFastMain_Screen.SignaturesHasChanged


            ' Alarms are reread only for web sessions and only when the dashboard reports a
            ' changed alarm flag; the siren is cleared first and then set if any active alarm has
            ' its siren on.
            If IsWeb AndAlso m_objMain_Screen.AlarmFlagHasChange Then
                ReadActiveAlarms()
                m_objMain_Screen.IsSiren = False
                If m_objActiveAlarms.IsSirenOnExist() Then
                    m_objMain_Screen.IsSiren = True
                End If
            End If

            WriteLoggerFile("PlatinumPro", "ReadAndDisplayMainScreenData", Nothing, 0, "m_objMainScreenParametersManager.ResetAllParametersValues", Nothing, config_set.DebugSet.LogMainScreenThread, False, "", False, False, "", config_set.DebugSet.LogMainScreenThread)

            'Update Parameters
            m_objMainScreenParametersManager.ResetAllParametersValues(m_intControllerNumber)
            ' These run after ResetAllParametersValues, so each cycle starts from reset values
            ' before status, sensor and relay values are filled in again.
            ShowStatusParametersValuesInMainScreen(SelectedLanguage)
            ShowSensorsParametersValuesInMainScreen(SelectedLanguage)
            ShowRelaysParametersValuesInMainScreen(SelectedLanguage)


            'Load main screen parameters and displays
            LoadMainScreenParametersToGrid(TableObj, SelectedLanguage)
            WriteLoggerFile("PlatinumPro", "ReadAndDisplayMainScreenData", Nothing, 0, "END", Nothing, config_set.DebugSet.LogMainScreenThread, False, "", False, False, "", config_set.DebugSet.LogMainScreenThread)
            ' The controller counts as locked only when it reports a lock and current user 0; for
            ' example, a lock with user 2 gives ControllerLocked = False.
            If m_objMain_Screen.IsControllerLocked AndAlso m_objMain_Screen.CurrentUser = 0 Then
                ControllerLocked = True
            Else
                ControllerLocked = False
            End If
            Return MainScreenTableReadProcessStates.DATA_READ_SUCCESS '' Data Load to Grid

        Catch ex As Exception
            WriteErrorToFile("PlatinumPro", "ReadAndDisplayMainScreenData", m_intControllerNumber, Nothing, ex.ToString())
            Return MainScreenTableReadProcessStates.FAIL_TRANSLATE
        End Try

    End Function

    Public Overrides Function ReadAndDisplayFastMainScreenData(TableObj As SolnoLio.cTable, SelectedLanguage As Lang) As MainScreenTableReadProcessStates

        Try
            m_objFastMain_Screen.CurrentLanguage = SelectedLanguage
            ' Unlike the full read, every read failure here, whether NACK, timeout or another
            ' error, becomes FAIL_READ.
            If Not ReadFastMainScreenTable() Then
                Return MainScreenTableReadProcessStates.FAIL_READ '' Fail Reading from Controller
            End If
        Catch ex As Exception
            WriteErrorToFile("PlatinumPro", "ReadAndDisplayFastMainScreenData", m_intControllerNumber, Nothing, ex.ToString())
            Return MainScreenTableReadProcessStates.FAIL_READ '' Fail Reading from Controller
        End Try

        Try
            m_strSignatureChangeInfo = ""
            ' A signature change on the fast screen returns DATA_READ_SUCCESS, not BL_RETURN, and
            ' skips all parameter updates.
            If m_objFastMain_Screen.SignaturesHasChanged Then
                WriteLoggerFile("PlatinumPro", "ReadAndDisplayFastMainScreenData", m_intControllerNumber, Nothing, "Signatures Changed Detected from Controller! (" & m_strSignatureChangeInfo & ")")
                Return MainScreenTableReadProcessStates.DATA_READ_SUCCESS
            End If
            Dim mainScreenStatusSignatureChanged As Boolean = m_objMain_Screen.SignaturesHasChanged

            'Update Parameters
            m_objMainScreenParametersManager.ResetAllFastMainScreenParametersValues(m_intControllerNumber)

            If m_objFastMain_Screen.AlarmFlagHasChange Then
                ReadActiveAlarms()
                If m_objActiveAlarms.IsSirenOnExist() Then
                    m_objFastMain_Screen.IsSiren = True
                    m_objMain_Screen.IsSiren = True
                Else
                    m_objFastMain_Screen.IsSiren = False
                    m_objMain_Screen.IsSiren = False
                End If
            End If

            ShowStatusParametersValuesInFastMainScreen(SelectedLanguage)
            ShowSensorsParametersValuesInFastMainScreen(SelectedLanguage)
            ShowRelaysParametersValuesInFastMainScreen(SelectedLanguage)

            'Load main screen parameters and displays
            LoadFastMainScreenParametersToGrid(TableObj, SelectedLanguage)
            WriteLoggerFile("PlatinumPro", "ReadAndDisplayFastMainScreenData", Nothing, 0, "END", Nothing, config_set.DebugSet.LogMainScreenThread, False, "", False, False, "", False)

            ' Applies only on a touch client that is showing the main screen. It triggers when the
            ' saved switch flag differs from the controller's flag or when m_boolIsSwitchChanged
            ' was set from outside. For example, saved 3 and controller 4 stores 4, saves the
            ' config and forces a full main-screen read; the next poll then finds the flags equal.
            If IsTouch AndAlso (config_set.global_set.SwitchChangeFlag(m_intControllerNumber) <> m_objFastMain_Screen.SwitchChangeFlag Or m_boolIsSwitchChanged) AndAlso IsOnMainScreen Then
                config_set.global_set.SwitchChangeFlag(m_intControllerNumber) = m_objFastMain_Screen.SwitchChangeFlag
                config_set.Save()
                m_boolIsSwitchChanged = False
                WriteLoggerFile("PlatinumPro", "ReadAndDisplayFastMainScreenData", m_intControllerNumber, Nothing, "Switch Has Change!")
                ' Because the flag is saved and the public marker cleared before returning, one
                ' switch change forces only one full read.
                Return MainScreenTableReadProcessStates.FORCE_MAIN_SCREEN_DISPLAY 'Start Reading MainScreen
            End If

            Return MainScreenTableReadProcessStates.FAST_DATA_READ_SUCCESS ' Data Load to Grid

        Catch ex As Exception
            WriteErrorToFile("PlatinumPro", "ReadAndDisplayFastMainScreenData", m_intControllerNumber, Nothing, ex.ToString())
            Return MainScreenTableReadProcessStates.FAIL_TRANSLATE
        End Try

    End Function

    ''' <summary>
    ''' Reuses the single m_objActiveAlarms instance that the polling methods query for the siren.
    ''' Its data is copied only when both the size query and the read succeed, so a failed read
    ''' returns the same object without copying new data.
    ''' </summary>
    Public Overrides Function ReadActiveAlarms() As Object

        m_objActiveAlarms.InitializeTable(m_objTablesPreferencesInitiator, Nothing)
        If GetCommandSize(m_objActiveAlarms) AndAlso ReadTable(m_objActiveAlarms) Then
            m_objActiveAlarms.CopyData(DataDirection.FROM_METHOD_RETURN)
        End If

        Return m_objActiveAlarms
    End Function

End Class
