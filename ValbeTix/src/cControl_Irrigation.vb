' Drives one irrigation controller for the host application. It reads signatures, configuration,
' device maps, alarms and main-screen data from the device through table objects, and pushes the
' values into the shared main-screen parameter manager. Table objects follow the same cycle:
' InitializeTable with the shared preferences initiator, usually GetCommandSize, then ReadData or
' TransmitData, then CopyData in the chosen direction. Startup has an order:
' GetControllerSignature creates the configurator through SetControllerSignatures, most later
' loaders dereference it, and each Load* method refreshes only the parts whose stored signature no
' longer matches. The configuration loaders report through the shared
' m_boolLoadConfigProcessSucceded flag rather than their own results, so each one sets or reads
' that flag in turn.
Imports Irrigation
Imports SolnoLio
Imports DalnoMex
Imports DevicesGroupsManager
Imports Smart_Tables

Imports ValbeTix.BaseIrrigationController

''' <summary>
''' Builds on BaseIrrigationController and supplies the irrigation-specific table factory,
''' dashboard, alarm handling and configuration loading through the base class's overridable
''' members.
''' </summary>
Public Class cControl_Irrigation
    Inherits BaseIrrigationController

    Private Const NULL_EMPTY_VAL As Integer = -255

    ''' <summary>
    ''' Settings object passed to the InitializeTable call of each table in this class. Besides the
    ''' base initiator's data, it carries device-group, configurator, card and history-view
    ''' information for this controller.
    ''' </summary>
    Public Class IrrigationTablesPreferencesInitiatorObj
        Inherits TablesPreferencesInitiator

        Public DevicesGroupsManager As cDevicesGroupsManager
        Public Configurator As ControllerConfiguration.clsControllerConfiguratorManager
        Public NofAnalogInputCards
        Public PressureCardFailed As YES_NO

        ''' <summary>
        ''' Backing list for RelaysCardInfo. This object owns it, and Dispose clears it.
        ''' </summary>
        Private m_objRelaysCardInfo As List(Of Object)

        Public ArmControllerType As Boolean

        Public PressureToViewFunction As Global.Irrigation.modConsts.ValueConvertor

        Public IrrigationType As ControllerType

        Public MemoryVersion As Short

        Public HistoryViewItems As List(Of String)
        Public HeatMode As VarHeatMode
        Public HeatCycle As YES_NO

        Private m_intListRelaySwitchCardType As List(Of SWITCHED_CARD_TYPE)

        Public Sub New(ByVal _objCommincationMessageAssembly As Object)
            MyBase.New(_objCommincationMessageAssembly)
        End Sub

        Public Property RelaysCardInfo() As List(Of Object)
            Get
                If Not m_objRelaysCardInfo Is Nothing Then
                    Return m_objRelaysCardInfo
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal value As List(Of Object))
                ' The setter copies the items into a fresh list, so later changes to the caller's
                ' list are not seen here. A Nothing value is ignored and keeps the previous list.
                If Not IsNothing(value) Then
                    m_objRelaysCardInfo = New List(Of Object)
                    m_objRelaysCardInfo.AddRange(value.ToArray)
                End If
            End Set
        End Property

        Public Property ListRelaySwitchCardType() As List(Of SWITCHED_CARD_TYPE)
            Get
                If Not m_intListRelaySwitchCardType Is Nothing Then
                    Return m_intListRelaySwitchCardType
                Else
                    Return Nothing
                End If
            End Get

            Set(ByVal value As List(Of SWITCHED_CARD_TYPE))
                ' Copies element by element into a new list, with the same rule as RelaysCardInfo:
                ' a Nothing value leaves the current list unchanged.
                If Not IsNothing(value) Then
                    m_intListRelaySwitchCardType = New List(Of SWITCHED_CARD_TYPE)
                    For i As Integer = 0 To value.Count - 1
                        m_intListRelaySwitchCardType.Add(value(i))
                    Next
                End If
            End Set
        End Property


        ''' <summary>
        ''' Lets the base class release its resources first, then sets each relay card entry to
        ''' Nothing before dropping the list reference itself.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            MyBase.Dispose(disposing)
            If Not m_objRelaysCardInfo Is Nothing Then
                For i As Short = 0 To m_objRelaysCardInfo.Count - 1
                    m_objRelaysCardInfo(i) = Nothing
                Next
            End If
            m_objRelaysCardInfo = Nothing
            Me.ListRelaySwitchCardType = Nothing
        End Sub

    End Class

    ''' <summary>
    ''' Created in LoadControllerHardwareMap from the controller's memory version. If creating it
    ''' fails, that load stops at once with False.
    ''' </summary>
    Private m_objTablesFactory As IrrigationTableFactory
    ''' <summary>
    ''' Holds the stored signatures and cached configurations. It is created in
    ''' SetControllerSignatures and dereferenced by the signature properties and most Load* methods,
    ''' so GetControllerSignature or SetControllerSignatures must run before them.
    ''' </summary>
    Private m_objConfigurator As ControllerConfiguration.clsControllerConfiguratorManager
    ''' <summary>
    ''' Program configuration. It comes from the configurator's cache when the program signature is
    ''' unchanged, or is rebuilt in LoadControllrtInstallData after a fresh read.
    ''' InitiateTablePreferences does nothing while it is Nothing.
    ''' </summary>
    Private m_objProgramConfigData As cProgramConfigData
    Private m_listObjDevicesMultiLanguageNames As New List(Of List(Of String))
    Private m_objMain_Screen As DashBoard
    ''' <summary>
    ''' True until the first IsForceToReciveMainScreen query, which consumes it.
    ''' </summary>
    Private isFirstReceive As Boolean = True
    Private ReciveCount As Integer = 0
    ''' <summary>
    ''' True until the first successful full dashboard read, so the EC/pH status table is read on
    ''' that first pass even when the statuses table does not ask for it.
    ''' </summary>
    Private isFirstLoad As Boolean = True
    Private m_objOverview_Screen

    ''' <summary>
    ''' Maps menu captions to card kinds. It is filled once in the constructor with four distinct
    ''' keys.
    ''' </summary>
    Private m_listenumCardsTypeMenus As New Dictionary(Of String, CARD_KIND)

    ''' <summary>
    ''' Filled by the configurator during UpdateAllSignatures with a description of what changed. It
    ''' is cleared at the start of each update and of each full display cycle.
    ''' </summary>
    Private m_strSignatureChangeInfo As String

    ''' <summary>
    ''' Result of the last dashboard read. Callers use it after ReadMainScreenTable returns False to
    ''' tell a signature change or a timeout apart from other failures.
    ''' </summary>
    Private m_enumMainScreenReadResult As Communication.ProtocolError

    ''' <summary>
    ''' History column names. They are loaded once from the XML file and then handed to the
    ''' initiator.
    ''' </summary>
    Private m_listStrHistoryViewItems As List(Of String)
    Private m_listStrRelatedTablesObjectNames As List(Of String)


    ''' <summary>
    ''' Last device group definition that loaded completely. SaveDevicesDefintion saves only once
    ''' this has been set.
    ''' </summary>
    Private m_objDevicesGroupsDefinition As DevicesGroup

    ''' <summary>
    ''' One instance, reused by each ReadActiveAlarms call and exposed through ActiveAlarms.
    ''' </summary>
    Private m_objActiveAlarms As New ActiveAlarm

    Public m_boolIsSwitchChanged As Boolean = False

    Private m_objStatusBar

    Private m_boolSignatureChanged As Boolean = False
    ''' <summary>
    ''' Serialises ExportOverviewStatus calls. No other member here takes this lock.
    ''' </summary>
    Private m_objOverviewStatusLock As New Object

    Protected Const ALARM_MAINSCREEN_INDEX As Byte = 0
    ''' <summary>
    ''' Alarm table, replaced on each ReadAlaramsFromController call.
    ''' load_alarm_value_to_main_screen_array reads it, so the alarm read must come first in a
    ''' display cycle.
    ''' </summary>
    Protected m_objAlarms As SolnoLio.NetAlarm

    ''' <summary>
    ''' Creates the controller-specific initiator first, because table objects are initialised with
    ''' it. It then registers the four card menus and turns on signature handling and history
    ''' database support.
    ''' </summary>
    Public Sub New(ByVal _objCommincationMessageAssembly As Object)
        MyBase.New(_objCommincationMessageAssembly)
        m_objTablesPreferencesInitiator = New IrrigationTablesPreferencesInitiatorObj(_objCommincationMessageAssembly)
        m_listenumCardsTypeMenus.Add("Analog Output", enumCardKind.AO)
        m_listenumCardsTypeMenus.Add("Analog Sensors", enumCardKind.AI1)
        m_listenumCardsTypeMenus.Add("Digital Sensors", enumCardKind.DI)
        m_listenumCardsTypeMenus.Add("Relay Layout", enumCardKind.RELAY)
        m_boolSupportSignatureBL = True
        ' Tables created through the initiator's factory delegate go through CreateTableObject.
        m_objFuncCreateReferenceToTableObject = AddressOf CreateTableObject
        IsSupportHistoryDatabase = True
    End Sub

    ''' <summary>
    ''' Asks the configurator whether any tracked signature differs from the stored one. It needs
    ''' SetControllerSignatures to have created the configurator.
    ''' </summary>
    Friend Overrides ReadOnly Property ControllerSignatureChanged As Boolean
        Get
            Return m_objConfigurator.SignatureHasChanged
        End Get
    End Property
    ''' <summary>
    ''' Returns True on the very first query and clears the first-receive flag as a side effect.
    ''' Later queries return True only when ReciveCount equals 10, so reading this property changes
    ''' its next result.
    ''' </summary>
    Friend ReadOnly Property IsForceToReciveMainScreen() As Boolean
        Get
            If isFirstReceive Then
                isFirstReceive = False
                Return True
            Else
                If ReciveCount = 10 Then
                    Return True
                End If
                Return False
            End If
        End Get
    End Property
    ''' <summary>
    ''' Checks only the system-signature slot of the configurator.
    ''' </summary>
    Friend Overrides ReadOnly Property ControllerSystemSignatureChanged As Boolean
        Get
            Return m_objConfigurator.SignatureHasChanged(SignatureType.ControllerSystem, "ControllerSystemSignatureChanged")
        End Get
    End Property

    ''' <summary>
    ''' Checks only the program-signature slot of the configurator.
    ''' </summary>
    Friend Overrides ReadOnly Property ControllerProgramSignatureChanged As Boolean
        Get
            Return m_objConfigurator.SignatureHasChanged(SignatureType.ControllerProgram, "ControllerProgramSignatureChanged")
        End Get
    End Property

    Public Overrides ReadOnly Property MainScreen As Object
        Get
            Return m_objMain_Screen
        End Get
    End Property
    ''' <summary>
    ''' Builds a new default-constructed ExtandControllerInfo on each access instead of caching one.
    ''' </summary>
    Public Overrides ReadOnly Property ExtendedControllerInfo As ExtandControllerInfo
        Get
            Return New ExtandControllerInfo
        End Get
    End Property
    Public Overrides ReadOnly Property ActiveAlarms As Object
        Get
            Return m_objActiveAlarms
        End Get
    End Property

    ''' <summary>
    ''' Tells the base class to load the irrigation metadata set.
    ''' </summary>
    Protected Overrides ReadOnly Property MetadataType() As DataLoadingType
        Get
            Return DataLoadingType.IrrigationMetaData
        End Get
    End Property

    Protected Property SignatureChanged() As Boolean
        Get
            Return m_boolSignatureChanged
        End Get
        Set(ByVal value As Boolean)
            m_boolSignatureChanged = value
        End Set
    End Property

    ''' <summary>
    ''' Reuses the signatures table across calls and reinitialises it each time. Only a successful
    ''' read assigns Signatures and returns True; a failed read or an exception returns False and
    ''' leaves the ByRef argument as the caller passed it.
    ''' </summary>
    Public Overrides Function ReadMenusSignaturesFromController(ByRef Signatures As SolnoLio.TablesSignatures) As Boolean
        Try
            ' IIf evaluates both branches, so a new IrrigationTablesSignatures is constructed on
            ' every call even when the existing one is kept.
            m_objTablesSignatures = IIf(m_objTablesSignatures Is Nothing, New IrrigationTablesSignatures, m_objTablesSignatures)
            m_objTablesSignatures.InitializeTable(m_objTablesPreferencesInitiator)

            WriteLoggerFile("Irrigation", "ReadMenusSignaturesFromController", m_intControllerNumber, m_objTablesSignatures.TableCmd, "Read All Tables Signature From Controller")

            If m_objTablesSignatures.ReadData(m_intControllerNumber) Then
                m_objTablesSignatures.CopyData(DataDirection.ReadFromDevice)
                Signatures = m_objTablesSignatures
                Return True
            Else
                WriteErrorToFile("Irrigation", "ReadMenusSignaturesFromController", m_intControllerNumber, m_objTablesSignatures.TableCmd, "Failed reading table from controller.")
            End If
            Return False
        Catch ex As Exception
            WriteErrorToFile("Irrigation", "ReadMenusSignaturesFromController", m_intControllerNumber, 0, ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sets the main-screen alarm flag from the global alarm status. NoAlarm or an empty house
    ''' clears it, Alarm sets it, and any other status leaves the previous value. The alarm count is
    ''' always written, and CheckAlarm then processes the raw alarm data.
    ''' </summary>
    Protected Sub load_alarm_value_to_main_screen_array()
        ' An empty house clears the flag even while an alarm is active. Or evaluates both
        ' comparisons, so m_objAlarms must not be Nothing.
        If m_objAlarms.Global_Alarm_Status = Alarm_Status.NoAlarm Or m_enumEmptyHouse = YES_NO.Yes Then
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Alarm, False, m_intControllerNumber)
        ElseIf m_objAlarms.Global_Alarm_Status = Alarm_Status.Alarm Then
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Alarm, True, m_intControllerNumber)
        End If
        m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.NumAlarms, m_objAlarms.AlarmCount, m_intControllerNumber)
        CheckAlarm(m_objAlarms.NetAlarm)
    End Sub

    ''' <summary>
    ''' Builds and reads a fresh alarm table on every call. It returns True only when the device
    ''' answered and the data was copied in. An exception is logged and returned as False, which
    ''' makes the calling display cycle report ReadedFailed.
    ''' </summary>
    Protected Function ReadAlaramsFromController(ByVal SelectedLanguage As Boolean)
        Try
            m_objAlarms = New SolnoLio.NetAlarm
            m_objAlarms.InitializeTable(m_objTablesPreferencesInitiator)

            If m_objAlarms.ReadAlarm(m_intControllerNumber) Then
                m_objAlarms.CopyData(DataDirection.ReadFromDevice)
                Return True
            End If
            Return False
        Catch ex As Exception
            WriteErrorToFile("cControl_AC2000", "ReadAlaramsFromController", ControlNumber, 0, ex.ToString)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Takes a snapshot of the controller clock down to the minute and of the growth day, under the
    ''' overview lock. The house state is always reported as Closed.
    ''' </summary>
    Public Overrides Function ExportOverviewStatus(ByVal SelectedLanguage As Lang) As clsOverviewStatus
        Dim _objOverviewStatus As New clsOverviewStatus

        SyncLock m_objOverviewStatusLock
            Dim dt As New structDT
            dt.Year = ControllerTime.Year
            dt.Month = ControllerTime.Month
            dt.Day = ControllerTime.Day

            dt.Hour = ControllerTime.Hour
            dt.Minute = ControllerTime.Minute

            _objOverviewStatus.ControllerDT = dt
            _objOverviewStatus.GrowthDay = GrowthDay
            _objOverviewStatus.HouseBoordingStatus = HouseStates.Closed

        End SyncLock

        Return _objOverviewStatus
    End Function

    ''' <summary>
    ''' Checks a user by level name and password against control_pass, then writes the matching
    ''' authentication level into the controller's security table. Spaces are removed from the user
    ''' name, so "A B" becomes "AB", and the result must match a PasswordLevel name exactly.
    ''' Enum.Parse throws on any other name, and nothing here catches it. The whole check runs only
    ''' when CheckPassword returns True.
    ''' </summary>
    Friend Overrides Function LogIn(ByVal userName As String, ByVal password As String) As Boolean
        If CheckPassword() Then
            Dim currentUser As String = userName.Replace(" ", "")

            ' A stored value of 0 for the level refuses the login outright, whatever password was
            ' typed.
            If control_pass(CInt([Enum].Parse(GetType(PasswordLevel), currentUser))) = 0 Then
                Return False
            Else
                If control_pass(CInt([Enum].Parse(GetType(PasswordLevel), currentUser))) = password Then
                    Dim _objSystemSecurity As New SystemSecurity
                    _objSystemSecurity.InitializeTable(m_objTablesPreferencesInitiator)
                    ' The security table is read first, so the write-back changes SecurityUsers
                    ' and otherwise sends the values the device returned.
                    If _objSystemSecurity.ReadData(m_intControllerNumber) Then
                        _objSystemSecurity.SecurityUsers = CInt([Enum].Parse(GetType(PasswordAuthentication), currentUser))
                        _objSystemSecurity.CopyData(DataDirection.WriteToDevice)
                        If _objSystemSecurity.TransmitData(m_intControllerNumber) Then
                            ' The session level is recorded only after the device accepts the
                            ' transmit, so a failed write leaves CurrentUserPassword unchanged.
                            m_objTablesPreferencesInitiator.CurrentUserPassword = [Enum].Parse(GetType(PasswordLevel), currentUser)
                            Return True
                        End If
                    End If
                End If
            End If
        End If
        Return False
    End Function

    Friend Overrides Function GetSignatureChangeFromStatusBar() As Boolean
        Return SignatureChanged
    End Function
    ''' <summary>
    ''' Reads the security table and sends it back unchanged. Returns True only if both the read and
    ''' the transmit succeed, and only when CheckPassword(True) allows the attempt.
    ''' </summary>
    Friend Overrides Function SystemLocked() As Boolean

        If CheckPassword(True) Then
            Dim _objSystemSecurity As New SystemSecurity
            _objSystemSecurity.InitializeTable(m_objTablesPreferencesInitiator)
            If _objSystemSecurity.ReadData(m_intControllerNumber) Then
                _objSystemSecurity.CopyData(DataDirection.WriteToDevice)
                If _objSystemSecurity.TransmitData(m_intControllerNumber) Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Only stores the shared parameter manager. The status, sensor, EC/pH and alarm display
    ''' methods all write into it, so it must be set before any display cycle.
    ''' </summary>
    Public Overrides Sub DefaultMainScreen(objMainScreenParametersManager As clsMainScreenParametersManager)
        Me.m_objMainScreenParametersManager = objMainScreenParametersManager
    End Sub

    ''' <summary>
    ''' Creates the dashboard table. InitMainScreenTableData and both read-and-display methods
    ''' dereference it, so it has to exist before they run.
    ''' </summary>
    Public Overrides Sub CreateMainScreenObject()
        m_objMain_Screen = New DashBoard()
    End Sub

    ''' <summary>
    ''' Runs in two phases with separate failure results. The read phase (alarms, then the dashboard
    ''' and, if needed, the EC/pH status) yields ReadedFailed, SignatureChanged or
    ''' MainScreenTimeOutError. The display phase yields DisplayFailed. Parameter values are reset
    ''' before they are filled again, and Readed is returned only after the grid load has finished.
    ''' </summary>
    Public Overrides Function ReadAndDisplayMainScreenData(TableObj As cTable, ByVal SelectedLanguage As Lang) As MainScreenTableReadProcessStates
        Try
            If ReadAlaramsFromController(SelectedLanguage) = False Then
                Return MainScreenTableReadProcessStates.ReadedFailed
            End If

            m_objMain_Screen.CurrentLanguage = SelectedLanguage

            If ReadMainScreenTable() = False Then
                ' ReadMainScreen stores the protocol result that explains the False. Example: if
                ' the dashboard read succeeds but the EC/pH read throws, ReadMainScreenTable
                ' returns False with the stored result still NO_ERRORS, and the else branch
                ' reports ReadedFailed.
                If m_enumMainScreenReadResult = Communication.ProtocolError.SignatureChanged Then
                    Return MainScreenTableReadProcessStates.SignatureChanged
                ElseIf m_enumMainScreenReadResult = Communication.ProtocolError.MainScreenTimeOutError Then
                    WriteErrorToFile("cController_Irrigation", "ReadAndDisplayMainScreenData", m_intControllerNumber, 0, "Time out waiting for main screen request")
                    Return MainScreenTableReadProcessStates.MainScreenTimeOutError
                Else
                    Return MainScreenTableReadProcessStates.ReadedFailed
                End If
            End If
        Catch ex As Exception
            WriteErrorToFile("cController_Irrigation", "ReadAndDisplayMainScreenData", m_intControllerNumber, 0, ex.ToString)
            Return MainScreenTableReadProcessStates.ReadedFailed
        End Try

        Try
            m_strSignatureChangeInfo = ""


            ' Even after a successful read, the dashboard can report changed signatures. The cycle
            ' then ends as SignatureChanged before any value is reset or displayed.
            If m_objMain_Screen.SignaturesHasChanged Then
                WriteLoggerFile("cController_Irrigation", "ReadAndDisplayMainScreenData", m_intControllerNumber, 0, _
                            String.Format("Signature Change Detected! {0} Current Main Screen size: {1}", m_strSignatureChangeInfo, _
                            m_objMain_Screen.TableSize), 0, True, True, "", False, True, "", True)
                Return MainScreenTableReadProcessStates.SignatureChanged
            End If

            WriteLoggerFile("Irrigation", "ReadAndDisplayMainScreenData", 0, 0, "m_objMainScreenParametersManager.ResetAllParametersValues", 0, config_set.DebugSet.LogMainScreenThread, True, "", False, False)

            ' Order matters here. The reset comes first, then status (which includes alarms),
            ' sensor and EC/pH values, and the grid load last.
            Me.m_objMainScreenParametersManager.ResetAllParametersValues(Me.m_intControllerNumber)
            ShowStatusParametersValuesInMainScreen(SelectedLanguage)
            ShowSensorsParametersValuesInMainScreen(SelectedLanguage)
            Me.Show_ECPH_Status_Params(SelectedLanguage)
            LoadMainScreenParametersToGrid(TableObj, SelectedLanguage)
            WriteLoggerFile("cController_Irrigation", "ReadAndDisplayMainScreenData", 0, 0, "END", 0, config_set.DebugSet.LogMainScreenThread, True, "", False, False)
            Return MainScreenTableReadProcessStates.Readed
        Catch ex As Exception
            WriteErrorToFile("Irrigation", "ReadAndDisplayMainScreenData", m_intControllerNumber, 0, ex.ToString)
            Return MainScreenTableReadProcessStates.DisplayFailed
        End Try

    End Function

    ''' <summary>
    ''' A lighter cycle. It reads alarms and the statuses table instead of the whole dashboard, then
    ''' runs the same display steps. Unlike the full cycle, it does not check the dashboard
    ''' signature after the read. Display errors return ReadedFailed rather than DisplayFailed, and
    ''' success returns ReadedStatuses.
    ''' </summary>
    Public Overrides Function ReadAndDisplayFastMainScreenData(TableObj As cTable, ByVal SelectedLanguage As Lang) As MainScreenTableReadProcessStates
        Try
            Try

                If ReadAlaramsFromController(SelectedLanguage) = False Then
                    Return MainScreenTableReadProcessStates.ReadedFailed
                End If

                m_objMain_Screen.CurrentLanguage = SelectedLanguage

                If ReadMainScreenStatusesTable() = False Then
                    If m_enumMainScreenReadResult = Communication.ProtocolError.SignatureChanged Then
                        Return MainScreenTableReadProcessStates.SignatureChanged
                    ElseIf m_enumMainScreenReadResult = Communication.ProtocolError.MainScreenTimeOutError Then
                        WriteErrorToFile("cController_Irrigation", "ReadAndDisplaySatusesMainScreenData", m_intControllerNumber, 0, "Time out waiting for main screen request")
                        Return MainScreenTableReadProcessStates.MainScreenTimeOutError
                    Else
                        Return MainScreenTableReadProcessStates.ReadedFailed
                    End If
                End If
            Catch ex As Exception
                WriteErrorToFile("cController_Irrigation", "ReadAndDisplaySatusesMainScreenData", m_intControllerNumber, 0, ex.ToString)
                Return MainScreenTableReadProcessStates.ReadedFailed
            End Try

            ' The statuses sub-table gets the language separately here. The full cycle sets the
            ' language only on the dashboard.
            m_objMain_Screen.m_objMain_Screen_Statuses.CurrentLanguage = SelectedLanguage
            ShowStatusParametersValuesInMainScreen(SelectedLanguage)
            ShowSensorsParametersValuesInMainScreen(SelectedLanguage)
            Me.Show_ECPH_Status_Params(SelectedLanguage)
            LoadMainScreenParametersToGrid(TableObj, SelectedLanguage)
        Catch ex As Exception
            WriteErrorToFile("Irrigation", "ReadAndDisplayFastMainScreenData", m_intControllerNumber, 0, ex.ToString)
            Return MainScreenTableReadProcessStates.ReadedFailed
        End Try

        Try
            Return MainScreenTableReadProcessStates.ReadedStatuses
        Catch ex As Exception
            WriteErrorToFile("Irrigation", "ReadAndDisplayFastMainScreenData", m_intControllerNumber, 0, ex.ToString)
            Return MainScreenTableReadProcessStates.DisplayFailed
        End Try

    End Function

    ''' <summary>
    ''' Reinitialises and re-reads the same alarm object on each call and returns it. GetCommandSize
    ''' runs before ReadTable, as in the other reads here.
    ''' </summary>
    Public Overrides Function ReadActiveAlarms() As Object
        m_objActiveAlarms.InitializeTable(m_objTablesPreferencesInitiator)
        GetCommandSize(m_objActiveAlarms)
        Me.ReadTable(DirectCast(m_objActiveAlarms, SolnoLio.cTable))
        m_objActiveAlarms.CopyData(DataDirection.ReadFromDevice)
        Return m_objActiveAlarms
    End Function

    ''' <summary>
    ''' Reads the dashboard first. It then reads the EC/pH status when the statuses table asks for
    ''' it or on the first load, and only after that clears the first-load flag. Any exception
    ''' becomes False, and m_enumMainScreenReadResult keeps whatever ReadMainScreen last stored.
    ''' </summary>
    Protected Overridable Function ReadMainScreenTable() As Boolean
        Try
            If Not ReadMainScreen() Then Return False
            If Me.m_objMain_Screen.m_objMain_Screen_Statuses.ShouldReadEC_PH_Status Or isFirstLoad Then
                ReadECPH_Status()
            End If
            HandleReceive()
            WriteLoggerFile("Irrigation", "ReadMainScreenTable", 0, 0, "END", 0, config_set.DebugSet.LogMainScreenThread, True, "", False, False)

            Return True
        Catch ex As Exception
            WriteErrorToFile("Irrigation", "ReadMainScreenTable", 0, 0, ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Queries the size, reads, and copies into the EC/pH fields that Show_ECPH_Status_Params and
    ''' ShowSensorsParametersValuesInMainScreen publish.
    ''' </summary>
    Private Sub ReadECPH_Status()
        GetCommandSize(Me.m_objMain_Screen.m_objEC_PH_Status)
        m_objMain_Screen.m_objEC_PH_Status.ReadData(m_intControllerNumber)
        m_objMain_Screen.m_objEC_PH_Status.CopyData(DataDirection.ReadFromDevice)
    End Sub

    ''' <summary>
    ''' Clears the first-load flag, so later full reads fetch the EC/pH status only when the
    ''' statuses table asks for it.
    ''' </summary>
    Private Sub HandleReceive()
        isFirstLoad = False
    End Sub

    ''' <summary>
    ''' Both ACK_OFF and NO_ERRORS count as success. Any other protocol result returns False and
    ''' keeps that result for the caller. The copy into the dashboard's fields runs only on success,
    ''' so a failed read keeps the previous values.
    ''' </summary>
    Private Function ReadMainScreen() As Boolean
        If config_set.comm_set.ReloadProtocolConfig Then
            config_set.comm_set.ReloadProtocolConfig = False
        End If
        m_enumMainScreenReadResult = Me.m_objMain_Screen.ReadMainScreen(Me.m_intControllerNumber, False)
        If m_enumMainScreenReadResult <> Communication.ProtocolError.ACK_OFF Then
            If m_enumMainScreenReadResult <> Communication.ProtocolError.NO_ERRORS Then
                WriteLoggerFile("Irrigation", "ReadMainScreenTable", 0, 0, "END", 0, config_set.DebugSet.LogMainScreenThread, True, "", False, False)
                Return False
            End If
        End If

        WriteLoggerFile("Irrigation", "ReadMainScreenTable", 0, 0, "START call to CopyData", 0, config_set.DebugSet.LogMainScreenThread, True, "", False, False)
        Me.m_objMain_Screen.CopyData(DataDirection.ReadFromDevice)
        Return True
    End Function

    ''' <summary>
    ''' Reinitialises the statuses table on every call. An initialisation error is logged, but the
    ''' size query and read still go ahead. Returns True only when the read succeeds and the data
    ''' has been copied.
    ''' </summary>
    Protected Overridable Function ReadMainScreenStatusesTable() As Boolean
        Try
            Try
                Me.m_objMain_Screen.m_objMain_Screen_Statuses.InitializeTable(m_objTablesPreferencesInitiator)
            Catch ex As Exception
                WriteErrorToFile("Irrigation", "ReadMainScreenStatusesTable", 0, 0, "InitializeTable" & vbNewLine & ex.ToString)
            End Try

            GetCommandSize(Me.m_objMain_Screen.m_objMain_Screen_Statuses)

            If Me.m_objMain_Screen.m_objMain_Screen_Statuses.ReadMainScreenStatuses(m_intControllerNumber) Then
                WriteLoggerFile("Irrigation", "ReadMainScreenStatusesTable", 0, 0, "START call to CopyData", 0, config_set.DebugSet.LogMainScreenThread, True, "", False, False)
                Me.m_objMain_Screen.m_objMain_Screen_Statuses.CopyData(DataDirection.ReadFromDevice)
                WriteLoggerFile("Irrigation", "ReadMainScreenStatusesTable", 0, 0, "END", 0, config_set.DebugSet.LogMainScreenThread, True, "", False, False)
            Else
                Return False
            End If
            Return True
        Catch ex As Exception
            WriteErrorToFile("Irrigation", "ReadMainScreenStatusesTable", 0, 0, ex.ToString)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Prepares both dashboard tables. Each is initialised before its size is queried, and the
    ''' EC/pH table is sized before the dashboard. CreateMainScreenObject must have run first.
    ''' </summary>
    Friend Overrides Sub InitMainScreenTableData()
        Me.m_objMain_Screen.InitializeTable(m_objTablesPreferencesInitiator)
        Me.m_objMain_Screen.m_objEC_PH_Status.InitializeTable(m_objTablesPreferencesInitiator)
        GetCommandSize(Me.m_objMain_Screen.m_objEC_PH_Status)
        GetCommandSize(Me.m_objMain_Screen)

        WriteLoggerFile("clsControllerManager", "InitMainScreenTableData", m_intControllerNumber, 0, _
                        String.Format("Init main screen ==> table size {0}", Me.m_objMain_Screen.TableSize))

    End Sub

    ''' <summary>
    ''' Writes the controller time trimmed to hours and minutes, then the alarm values. Example:
    ''' "14:05:33" keeps everything before the last colon and becomes "14:05". An empty time stays
    ''' empty. A non-empty time without a colon makes LastIndexOf return -1 and Substring throw; the
    ''' catch logs this, and the alarm update is skipped too.
    ''' </summary>
    Protected Sub ShowStatusParametersValuesInMainScreen(ByVal SelectedLanguage As Lang)
        Try
            Dim tempTime As String = Me.m_objMain_Screen.Time
            If tempTime <> "" Then
                tempTime = tempTime.ToString.Substring(0, tempTime.ToString.LastIndexOf(":"))
            Else
                tempTime = String.Empty
            End If
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Time, tempTime, Me.m_intControllerNumber)
            Me.load_alarm_value_to_main_screen_array()
        Catch ex As Exception
            WriteErrorToFile("Irrigation", "ShowStatusParametersValuesInMainScreen", m_intControllerNumber, 0, ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Publishes the EC/pH summary and six values for each of eight dosing channels. Keys are
    ''' looked up by name, with loop index i mapping to suffix i + 1. So i = 0 fills Fert_Open1
    ''' through Dosing_Pump_Type1, and i = 7 fills the keys ending in 8.
    ''' </summary>
    Protected Sub Show_ECPH_Status_Params(ByVal SelectedLanguage As Lang)
        Try
            ' The Filter_Status0 and Filter_Status1 keys receive the EC/pH status and the
            ' fertilizer quantity.
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Filter_Status0, Me.m_objMain_Screen.m_objEC_PH_Status.EC_PH_STATUS, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Filter_Status1, Me.m_objMain_Screen.m_objEC_PH_Status.Fertilizer_Quantity, Me.m_intControllerNumber)

            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Fert_Target, Me.m_objMain_Screen.m_objEC_PH_Status.Ec_Pre_Target, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Fert_Actual, Me.m_objMain_Screen.m_objEC_PH_Status.Ec_Pre_Actual, Me.m_intControllerNumber)

            For i As Integer = 0 To 7
                ' If a composed key name is missing from MainScreenParametersKeys, Enum.Parse
                ' throws. The catch rethrows, so the calling cycle's handler decides the result.
                Dim Fert_Open_Key As MainScreenParametersKeys = DirectCast([Enum].Parse(GetType(MainScreenParametersKeys), "Fert_Open" & (i + 1).ToString), MainScreenParametersKeys)
                Dim Fert_Min_Key As MainScreenParametersKeys = DirectCast([Enum].Parse(GetType(MainScreenParametersKeys), "Fert_Min" & (i + 1).ToString), MainScreenParametersKeys)
                Dim Fert_Act_Key As MainScreenParametersKeys = DirectCast([Enum].Parse(GetType(MainScreenParametersKeys), "Fert_Act" & (i + 1).ToString), MainScreenParametersKeys)
                Dim Fert_Max_Key As MainScreenParametersKeys = DirectCast([Enum].Parse(GetType(MainScreenParametersKeys), "Fert_Max" & (i + 1).ToString), MainScreenParametersKeys)
                Dim Fert_Flow_Key As MainScreenParametersKeys = DirectCast([Enum].Parse(GetType(MainScreenParametersKeys), "Fert_Flow" & (i + 1).ToString), MainScreenParametersKeys)
                Dim Dosing_Pump_Type_Key As MainScreenParametersKeys = DirectCast([Enum].Parse(GetType(MainScreenParametersKeys), "Dosing_Pump_Type" & (i + 1).ToString), MainScreenParametersKeys)

                m_objMainScreenParametersManager.UpdateItemValueByKey(Fert_Open_Key, Me.m_objMain_Screen.m_objEC_PH_Status.Fert_Open(i), Me.m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(Fert_Min_Key, Me.m_objMain_Screen.m_objEC_PH_Status.Fert_Min(i), Me.m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(Fert_Act_Key, Me.m_objMain_Screen.m_objEC_PH_Status.Fert_Act(i), Me.m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(Fert_Max_Key, Me.m_objMain_Screen.m_objEC_PH_Status.Fert_Max(i), Me.m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(Fert_Flow_Key, Me.m_objMain_Screen.m_objEC_PH_Status.Fert_Flow(i), Me.m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(Dosing_Pump_Type_Key, Me.m_objMain_Screen.m_objEC_PH_Status.Dosing_Pump_Type(i), Me.m_intControllerNumber)
            Next


        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Copies dashboard values into the parameter manager one key at a time. Most come from the
    ''' dashboard itself, the EC and pH pairs from the EC/pH status table, flushing and activity
    ''' flags from the statuses table, and chart series from the dashboard's chart data. Any failure
    ''' is passed up to the calling read-and-display method.
    ''' </summary>
    Protected Sub ShowSensorsParametersValuesInMainScreen(ByVal SelectedLanguage As Lang)
        Try
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Sequence, Me.m_objMain_Screen.Sequence, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Cycle_Prog, Me.m_objMain_Screen.Cycle_Prog, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Cycle_Act, Me.m_objMain_Screen.Cycle_Act, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Active_Order, Me.m_objMain_Screen.Active_Order, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Pump1, Me.m_objMain_Screen.Pump1, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Pump2, Me.m_objMain_Screen.Pump2, Me.m_intControllerNumber)

            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Pump3, Me.m_objMain_Screen.Pump3, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Pump4, Me.m_objMain_Screen.Pump4, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Pump5, Me.m_objMain_Screen.Pump5, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Pump6, Me.m_objMain_Screen.Pump6, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Main_Valve1, Me.m_objMain_Screen.Main_Valve1, Me.m_intControllerNumber)

            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Main_Valve2, Me.m_objMain_Screen.Main_Valve2, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Main_Valve3, Me.m_objMain_Screen.Main_Valve3, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Main_Valve4, Me.m_objMain_Screen.Main_Valve4, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Main_Valve5, Me.m_objMain_Screen.Main_Valve5, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Main_Valve6, Me.m_objMain_Screen.Main_Valve6, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Valve1, Me.m_objMain_Screen.Valve1, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Valve2, Me.m_objMain_Screen.Valve2, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Valve3, Me.m_objMain_Screen.Valve3, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Valve4, Me.m_objMain_Screen.Valve4, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Valve_Prog, Me.m_objMain_Screen.Valve_Prog, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Fert_Prog, Me.m_objMain_Screen.Fert_Prog, Me.m_intControllerNumber)

            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Next_Seq, Me.m_objMain_Screen.Next_Seq, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Dry_Cont, Me.m_objMain_Screen.Dry_Cont, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Rad_Sum, Me.m_objMain_Screen.Rad_Sum, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Manual_Prog, Me.m_objMain_Screen.Manual_Prog, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Pause, Me.m_objMain_Screen.Pause, Me.m_intControllerNumber)

            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.EC_Pre_Process, Me.m_objMain_Screen.EC_Pre_Process, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Uncomp_Prog, Me.m_objMain_Screen.Uncomp_Prog, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Valves_In_Irrigation, Me.m_objMain_Screen.Valves_In_Irrigation, Me.m_intControllerNumber)
            ' EC and pH targets and actuals come from the EC/pH status table. A full read
            ' refreshes that table only on the first load or on request, so these values can be
            ' older than the rest of the dashboard.
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.EC_Target, Me.m_objMain_Screen.m_objEC_PH_Status.Ec_Target, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.EC_Actual, Me.m_objMain_Screen.m_objEC_PH_Status.Ec_Actual, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.PH_Target, Me.m_objMain_Screen.m_objEC_PH_Status.Ph_Target, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.PH_Actual, Me.m_objMain_Screen.m_objEC_PH_Status.Ph_Actual, Me.m_intControllerNumber)

            ' Key and field names differ for some entries: Average_Temperature takes Avg_Temp,
            ' Inside_Humidity takes Humidity, Rem_Time takes Remaining_Time and ControllerDate
            ' takes DDate.
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Average_Temperature, Me.m_objMain_Screen.Avg_Temp, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Inside_Humidity, Me.m_objMain_Screen.Humidity, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Flow, Me.m_objMain_Screen.Flow, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Flow_nom, Me.m_objMain_Screen.Flow_nom, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Next_Seq_Time, Me.m_objMain_Screen.Next_Seq_Time, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Rem_Time, Me.m_objMain_Screen.Remaining_Time, Me.m_intControllerNumber)

            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Outside_Temperature, Me.m_objMain_Screen.Outside_Temperature, Me.m_intControllerNumber)


            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Water_Mode, Me.m_objMain_Screen.Water_Mode, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Water_Prg_Qty, Me.m_objMain_Screen.Water_Prg_Qty, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Water_Act_Qty, Me.m_objMain_Screen.Water_Act_Qty, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Water_Left, Me.m_objMain_Screen.Water_Left, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Water_Prg_Time, Me.m_objMain_Screen.Water_Prg_Time, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Water_Act_Time, Me.m_objMain_Screen.Water_Act_Time, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.ControllerDate, Me.m_objMain_Screen.DDate, Me.m_intControllerNumber)
            ' Flushing values come from the statuses sub-table, which the fast cycle refreshes on
            ' each call.
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Flushing_Status, Me.m_objMain_Screen.m_objMain_Screen_Statuses.Flushing_Status, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Flushing_Delta_Pressue, Me.m_objMain_Screen.m_objMain_Screen_Statuses.Flushing_Delta_Pressure, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Flushing_Active, Me.m_objMain_Screen.m_objMain_Screen_Statuses.Flushing_Active, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Flushing_Filter_Qty, Me.m_objMain_Screen.m_objMain_Screen_Statuses.Flushing_Filter_Qty, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Misting_, Me.m_objMain_Screen.m_objMain_Screen_Statuses.Misting_, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Cooling_, Me.m_objMain_Screen.m_objMain_Screen_Statuses.Cooling_, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Irrigation_, Me.m_objMain_Screen.m_objMain_Screen_Statuses.Irrigation_, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Fert_, Me.m_objMain_Screen.m_objMain_Screen_Statuses.Fert_, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Booster_, Me.m_objMain_Screen.m_objMain_Screen_Statuses.Booster_, Me.m_intControllerNumber)
            ' Each chart series is passed whole under a single key.
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.EC_ACT_ARRAY, Me.m_objMain_Screen.m_structDashBoard.m_obj_Irrigation_Charts_Data.EC_Act_Array, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.PH_ACT_ARRAY, Me.m_objMain_Screen.m_structDashBoard.m_obj_Irrigation_Charts_Data.PH_Act_Array, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.EC_PRG_ARRAY, Me.m_objMain_Screen.m_structDashBoard.m_obj_Irrigation_Charts_Data.EC_Prg_Array, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.PH_PRG_ARRAY, Me.m_objMain_Screen.m_structDashBoard.m_obj_Irrigation_Charts_Data.PH_Prg_Array, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Flow_ACT_ARRAY, Me.m_objMain_Screen.m_structDashBoard.m_obj_Irrigation_Charts_Data.Flow_Act_Array, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Flow_PRG_ARRAY, Me.m_objMain_Screen.m_structDashBoard.m_obj_Irrigation_Charts_Data.Flow_Prg_Array, Me.m_intControllerNumber)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Configuration loading is allowed only from controller major version 3 up. Versions 3 or 4
    ''' return True; version 2 returns False.
    ''' </summary>
    Public Overrides Function StartConfigurationLoadProcess() As Boolean
        If m_intControllerVerMajor >= 3 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Replaces the configurator outright with one built from the four signatures, after disposing
    ''' the old one. It then rebuilds the device groups manager, which consults the new
    ''' configurator.
    ''' </summary>
    Public Overrides Sub SetControllerSignatures(ByVal systemSignature As String, ByVal programSignature As String, ByVal ioMapSignature As String, ByVal factoryDefaults As String)

        Utilities.DisposeObject(m_objConfigurator)

        m_objConfigurator = New ControllerConfiguration.clsControllerConfiguratorManager(SettingFolder, "", Me.ControllerInfo, systemSignature, programSignature, ioMapSignature, factoryDefaults)

        ' Must come after the configurator is created, because LoadIODevicesDefinition asks it
        ' which cached configurations are still valid.
        LoadIODevicesDefinition(systemSignature)

    End Sub

    ''' <summary>
    ''' Falls back to SetControllerSignatures when no configurator exists yet. Otherwise the
    ''' existing configurator compares the new signatures in place, which also fills
    ''' m_strSignatureChangeInfo.
    ''' </summary>
    Public Overrides Sub UpdateAllSignatures(ByVal systemSignature As String, ByVal programSignature As String, ByVal ioMapSignature As String, ByVal factoryDefaults As String)

        m_strSignatureChangeInfo = ""

        If m_objConfigurator Is Nothing Then
            SetControllerSignatures(systemSignature, programSignature, ioMapSignature, factoryDefaults)
        Else
            m_objConfigurator.CheckAndUpdateAllSignatures(New List(Of String)({systemSignature, programSignature, ioMapSignature, factoryDefaults}), m_strSignatureChangeInfo, True)
            ' A changed factory-defaults signature sets the global cold-start flag and raises
            ' COLD_START with this controller's number and -1.
            If m_objConfigurator.SignatureHasChanged(SignatureType.ControllerFactoryDefaults, "UpdateAllSignatures") Then
                clsControllerManager.IsColdStart = True
                WriteLoggerFile("Irrigation", "UpdateAllSignatures", m_intControllerNumber, 0, "IsColdStart = True", 0, True, False, "", False, False)
                modGlobals.EventManagerObj.Raise_Event(DalnoMex.clsEventsManager.Events.COLD_START, New List(Of Object)({m_intControllerNumber, -1}))
            End If

            ' Logs any change with the description the configurator produced.
            If m_objConfigurator.SignatureHasChanged() Then
                WriteLoggerFile("cController_Pro", "UpdateAllSignatures", m_intControllerNumber, 0, "Signature " & m_strSignatureChangeInfo & "Has Change")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds a fresh device groups manager, then seeds it from cached configuration only where the
    ''' matching signature is unchanged. It loads the IO map when the IO-map signature matches and
    ''' the program data when the program signature matches. Otherwise LoadIOMap and
    ''' LoadControllrtInstallData fetch those from the controller.
    ''' </summary>
    Protected Overrides Sub LoadIODevicesDefinition(Optional ByVal Signature As String = "")
        Utilities.DisposeObject(m_objDevicesGroupsManager)

        m_objDevicesGroupsManager = New DevicesGroupsManager.cDevicesGroupsManager(m_enumControllerType, "", Me.ControllerInfo, DBFolder, "ControllersDevicesGroups.db", Signature)
        m_objDevicesGroupsManager.SelectedLanguageForDisplay = Lang.NotSet

        If Not m_objConfigurator.SignatureHasChanged(SignatureType.ControllerIOMap, "LoadIODevicesDefinition") Then
            m_objDevicesGroupsManager.LoadIOMap(m_objConfigurator.GetConfiguration(DalnoMex.ConfigurationType.IOMap))
        End If

        If Not m_objConfigurator.SignatureHasChanged(SignatureType.ControllerProgram, "LoadIODevicesDefinition") Then
            m_objProgramConfigData = DirectCast(m_objConfigurator.GetConfiguration(DalnoMex.ConfigurationType.ProgramData), cProgramConfigData)

        End If
    End Sub


    ''' <summary>
    ''' Starts the shared success flag at True and builds the table factory for this memory version.
    ''' Only when the system signature changed does it read the system configuration and store it in
    ''' the configurator. The system signature is not saved here; LoadDevicesGroupDefinition saves
    ''' it after its own reads.
    ''' </summary>
    Public Overrides Function LoadControllerHardwareMap() As Boolean
        m_boolLoadConfigProcessSucceded = True

        Try
            Try
                ' CType converts the controller's memory version to a TableVersion. Any failure
                ' here ends the load at once with False.
                m_objTablesFactory = New IrrigationTableFactory(CType(Me.ControllerInfo.ControllerMemoryVersion, TableVersion))
            Catch ex As Exception
                WriteErrorToFile("Irrigation", "LoadControllerHardwareMap", m_intControllerNumber, 0, "m_enumControllerType = " & m_enumControllerType.ToString & " Me.ControllerInfo.ControllerMemoryVersion = " & ControllerInfo.ControllerMemoryVersion.ToString & " Failed Loading Object - PlatinumProTableFactory Init Controller MUST Failed" & vbNewLine & ex.ToString)
                m_boolLoadConfigProcessSucceded = False
                Return m_boolLoadConfigProcessSucceded
            End Try

            If m_objConfigurator.SignatureHasChanged(SignatureType.ControllerSystem, "LoadControllerHardwareMap") Then
                Dim objSystemConfig As New ControllerSystemConfigurationCommand
                ReadSystemConfig(objSystemConfig)
                ' ReadSystemConfig reports through the shared flag, not a return value, so the
                ' flag is checked before the result is stored.
                If m_boolLoadConfigProcessSucceded Then
                    m_objConfigurator.UpdateConfiguration(DalnoMex.ConfigurationType.SystemData, objSystemConfig.GetConfiguration(ConfigurationData.ConfigurationType.SystemData))
                End If
            End If
        Catch ex As Exception
            m_boolLoadConfigProcessSucceded = False
            WriteErrorToFile("Irrigation", "LoadControllerHardwareMap", m_intControllerNumber, 0, ex.ToString)
        End Try
        Return m_boolLoadConfigProcessSucceded
    End Function

    ''' <summary>
    ''' Initialises, queries the size, reads and copies. A failed size query or read leaves the
    ''' shared flag False and copies nothing.
    ''' </summary>
    Private Sub ReadSystemConfig(ByRef SystemConfig As ControllerSystemConfigurationCommand)
        Try
            SystemConfig.InitializeTable(m_objTablesPreferencesInitiator)

            If GetCommandSize(SystemConfig) Then
                m_boolLoadConfigProcessSucceded = SystemConfig.ReadData(m_intControllerNumber)
                WriteLoggerFile("Irrigation", "ReadSystemConfig", m_intControllerNumber, 0, "Read HARDWARE Setup From Controller")
                If m_boolLoadConfigProcessSucceded Then
                    SystemConfig.CopyData(DataDirection.ReadFromDevice)
                End If
            Else
                m_boolLoadConfigProcessSucceded = False
                Return
            End If
        Catch ex As Exception
            WriteErrorToFile("Irrigation", "ReadSystemConfig", m_intControllerNumber, 0, ex.ToString())
            m_boolLoadConfigProcessSucceded = False
        End Try
    End Sub

    ''' <summary>
    ''' Succeeds without any work when the system signature is unchanged and the manager has no new
    ''' group definition. Otherwise it reads output groups, then input groups (only if the first
    ''' read succeeded), into a temporary definition. The signature is saved and the definition
    ''' installed only when both reads succeed, so a partial read does not replace
    ''' m_objDevicesGroupsDefinition.
    ''' </summary>
    Public Overrides Function LoadDevicesGroupDefinition() As Boolean
        m_boolLoadConfigProcessSucceded = True

        ' And evaluates both sides, so NewGroupDefinition is read even when the signature check
        ' alone would decide.
        If Not m_objConfigurator.SignatureHasChanged(SignatureType.ControllerSystem, "LoadDevicesGroupDefinition") And Not m_objDevicesGroupsManager.NewGroupDefinition Then Return m_boolLoadConfigProcessSucceded

        Dim tempDef As New DevicesGroup()
        LoadOutputDevicesGroupDefinition(tempDef)

        If m_boolLoadConfigProcessSucceded = True Then LoadInputDevicesGroupDefinition(tempDef)

        If m_boolLoadConfigProcessSucceded = True Then
            m_objConfigurator.SaveSignature(SignatureType.ControllerSystem)
            m_objDevicesGroupsDefinition = tempDef
            m_objDevicesGroupsManager.LoadDevicesGroupsDefinition(tempDef, m_listObjDevicesMultiLanguageNames)
        End If
        Return m_boolLoadConfigProcessSucceded
    End Function

    ''' <summary>
    ''' Fills the caller's output group map only when the shared flag is still True after the read,
    ''' and returns that flag.
    ''' </summary>
    Public Overrides Function LoadOutputDevicesGroupDefinition(ByRef DevicesGroupsDefinition As DevicesGroup) As Boolean
        Dim objControllerOutputDevicesGroupsDefinition As New ControllerOutputDevicesGroupsDefinition
        ReadControllerOutputGroupDefinition(objControllerOutputDevicesGroupsDefinition)

        If m_boolLoadConfigProcessSucceded Then
            DevicesGroupsDefinition.OutputDevicesGroupMap = objControllerOutputDevicesGroupsDefinition.GetConfiguration(ConfigurationData.ConfigurationType.AnalogOutputs)
        End If
        Return m_boolLoadConfigProcessSucceded

    End Function

    ''' <summary>
    ''' Initialises, queries the size, reads and copies, recording the outcome in the shared flag. A
    ''' failed size query sets the flag False and skips the read.
    ''' </summary>
    Private Sub ReadControllerOutputGroupDefinition(ByRef objGrouDef As ControllerOutputDevicesGroupsDefinition)
        Try
            objGrouDef.InitializeTable(m_objTablesPreferencesInitiator)   'Initialize

            If GetCommandSize(objGrouDef) Then
                WriteLoggerFile("Irrigation", "ReadControllerOutputGroupDefinition", m_intControllerNumber, 0, "Read Controller Devices Groups Definition")
                m_boolLoadConfigProcessSucceded = objGrouDef.ReadData(m_intControllerNumber)
                If m_boolLoadConfigProcessSucceded Then
                    objGrouDef.CopyData(DataDirection.ReadFromDevice)
                End If
            Else
                m_boolLoadConfigProcessSucceded = False
                Exit Sub
            End If
        Catch ex As Exception
            WriteErrorToFile("Irrigation", "ReadControllerobjGrouDef", m_intControllerNumber, Command(), ex.ToString)
            m_boolLoadConfigProcessSucceded = False
        End Try
    End Sub

    ''' <summary>
    ''' Input counterpart of LoadOutputDevicesGroupDefinition. It fills InoutDevicesGroupMap only on
    ''' success.
    ''' </summary>
    Public Overrides Function LoadInputDevicesGroupDefinition(ByRef DevicesGroupsDefinition As DevicesGroup) As Boolean
        Dim objControllerInputDevicesGroupsDefinition As New ControllerInputDevicesGroupsDefinition
        ReadControllerInputGroupDefinition(objControllerInputDevicesGroupsDefinition)

        If m_boolLoadConfigProcessSucceded Then
            DevicesGroupsDefinition.InoutDevicesGroupMap = objControllerInputDevicesGroupsDefinition.GetConfiguration(ConfigurationData.ConfigurationType.InputDevices)
        End If
        Return m_boolLoadConfigProcessSucceded
    End Function

    ''' <summary>
    ''' Same pattern as the output reader: initialise, query the size, read, and copy only on
    ''' success, all through the shared flag.
    ''' </summary>
    Private Sub ReadControllerInputGroupDefinition(ByRef objGrouDef As ControllerInputDevicesGroupsDefinition)
        Try
            objGrouDef.InitializeTable(m_objTablesPreferencesInitiator)   'Initialize

            If GetCommandSize(objGrouDef) Then
                m_boolLoadConfigProcessSucceded = objGrouDef.ReadData(m_intControllerNumber)
                If m_boolLoadConfigProcessSucceded Then
                    objGrouDef.CopyData(DataDirection.ReadFromDevice)
                End If
            Else
                m_boolLoadConfigProcessSucceded = False
                Exit Sub
            End If
        Catch ex As Exception
            WriteErrorToFile("Irrigation", "ReadControllerobjGrouDef", m_intControllerNumber, Command(), ex.ToString)
            m_boolLoadConfigProcessSucceded = False
        End Try
    End Sub

    ''' <summary>
    ''' Runs only when the IO-map signature changed. It reads the device map and stores it in the
    ''' configurator on success. It then reloads the manager's IO map from whatever the configurator
    ''' holds, whether or not the read succeeded. The IO-map signature is saved only after success.
    ''' </summary>
    Public Overrides Function LoadIOMap() As Boolean
        m_boolLoadConfigProcessSucceded = True

        If m_objConfigurator.SignatureHasChanged(SignatureType.ControllerIOMap, "LoadIOMap") Then
            Dim objIOMap As New IOMap
            LoadOutputDevicesMap(objIOMap)

            If m_boolLoadConfigProcessSucceded Then
                m_objConfigurator.UpdateConfiguration(DalnoMex.ConfigurationType.IOMap, objIOMap)
            End If

            m_objDevicesGroupsManager.LoadIOMap(m_objConfigurator.GetConfiguration(DalnoMex.ConfigurationType.IOMap))

            If m_boolLoadConfigProcessSucceded Then
                m_objConfigurator.SaveSignature(SignatureType.ControllerIOMap)
            End If

        End If
        Return m_boolLoadConfigProcessSucceded

    End Function

    ''' <summary>
    ''' One controller table supplies both the output and the input device maps. Returns the shared
    ''' flag, which keeps the caller's value when the IO-map signature is unchanged.
    ''' </summary>
    Public Overrides Function LoadOutputDevicesMap(ByRef IOMap As IOMap) As Boolean
        If m_objConfigurator.SignatureHasChanged(SignatureType.ControllerIOMap, "LoadOutputDevicesMap") Then
            Dim objOutputDeviceMap As New ControllerOutputDeviceMap
            ReadControllerDeviceMapFromController(objOutputDeviceMap)

            If m_boolLoadConfigProcessSucceded Then
                IOMap.OutputDevicesMap = objOutputDeviceMap.GetConfiguration(ConfigurationData.ConfigurationType.OutputDevices)
                IOMap.InoutDevicesMap = objOutputDeviceMap.GetConfiguration(ConfigurationData.ConfigurationType.InputDevices)
            End If

        End If
        Return m_boolLoadConfigProcessSucceded
    End Function

    Private Sub ReadControllerDeviceMapFromController(ByRef DeviceMap As ControllerOutputDeviceMap)
        Try
            ' LoadMetadata is turned off before initialisation, as in the sensor-map and
            ' program-config reads.
            DeviceMap.LoadMetadata = False
            DeviceMap.InitializeTable(m_objTablesPreferencesInitiator)   'Initialize

            If GetCommandSize(DeviceMap) Then
                WriteLoggerFile("Irrigation", "ReadControllerDeviceMapFromController", m_intControllerNumber, 0, "Read From Controller Its Devices Installation Map")
                m_boolLoadConfigProcessSucceded = DeviceMap.ReadData(m_intControllerNumber)
                If m_boolLoadConfigProcessSucceded Then
                    DeviceMap.CopyData(DataDirection.ReadFromDevice)
                End If
            Else
                m_boolLoadConfigProcessSucceded = False
                Exit Sub
            End If
        Catch ex As Exception
            WriteErrorToFile("Irrigation", "ReadControllerDeviceMap", m_intControllerNumber, Command(), ex.ToString)
            m_boolLoadConfigProcessSucceded = False
        End Try
    End Sub

    ''' <summary>
    ''' Fills only InoutDevicesMap from the sensors table when the IO-map signature changed, and
    ''' returns the shared flag.
    ''' </summary>
    Public Overrides Function LoadInputDevicesMap(ByRef IOMap As IOMap) As Boolean
        If m_objConfigurator.SignatureHasChanged(SignatureType.ControllerIOMap, "LoadInputDevicesMap") Then
            Dim objInputDeviceMap As New ControllerInputDevicesMap
            ReadControllerSensorsMap(objInputDeviceMap)

            If m_boolLoadConfigProcessSucceded Then
                IOMap.InoutDevicesMap = objInputDeviceMap.GetConfiguration(ConfigurationData.ConfigurationType.InputDevices)
            End If

        End If
        Return m_boolLoadConfigProcessSucceded
    End Function

    ''' <summary>
    ''' Unlike the other readers, this one queries the size before turning off LoadMetadata and
    ''' initialising.
    ''' </summary>
    Private Sub ReadControllerSensorsMap(ByRef SensorsMap As ControllerInputDevicesMap)
        Try
            If GetCommandSize(SensorsMap) Then
                SensorsMap.LoadMetadata = False
                SensorsMap.InitializeTable(m_objTablesPreferencesInitiator)
                m_boolLoadConfigProcessSucceded = SensorsMap.ReadData(m_intControllerNumber)
                If m_boolLoadConfigProcessSucceded Then
                    SensorsMap.CopyData(DataDirection.ReadFromDevice)
                End If
            Else
                m_boolLoadConfigProcessSucceded = False
                Exit Sub
            End If
        Catch ex As Exception
            WriteErrorToFile("Irrigation", "ReadControllerDeviceMap", m_intControllerNumber, SensorsMap.TableCmd, ex.ToString)
            m_boolLoadConfigProcessSucceded = False
        End Try
    End Sub

    ''' <summary>
    ''' Loads the program install data and, on success, stores the program configuration in the
    ''' configurator. Any exception, including the one LoadControllrtInstallData raises when the
    ''' copy fails, marks the load as failed.
    ''' </summary>
    Public Overrides Sub ReceiveOnce()
        m_boolLoadConfigProcessSucceded = True
        Try
            LoadControllrtInstallData()
            If m_boolLoadConfigProcessSucceded Then
                Me.m_objConfigurator.UpdateConfiguration(DalnoMex.ConfigurationType.ProgramData, m_objProgramConfigData)
            End If
        Catch ex As Exception
            WriteErrorToFile("Irrigation", "ReceiveOnce_Lite", m_intControllerNumber, 0, ex.ToString)
            m_boolLoadConfigProcessSucceded = False
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the seven unit fields and m_objUnits in step with the controller's program data. With
    ''' default units initialised, the fields stay as they are, and m_objUnits is built from them
    ''' only if it is missing. Otherwise the fields are compared with currentData: any difference
    ''' sets m_boolUnitsChanged, copies all seven values and rebuilds m_objUnits, while no
    ''' difference clears the flag. Example: only pressure differs, so the flag becomes True and all
    ''' seven fields are copied.
    ''' </summary>
    Private Sub UpdateControllerCurrentUnits(ByVal currentData As cProgramConfigData)
        WriteLoggerFile("Irrigation", "UpdateControllerCurrentUnits", m_intControllerNumber, 0, "Setup table changed. Updating units.", 0, True, False, "", False, False)

        If m_boolIsDefaultUnitsWasInitialized Then
            WriteLoggerFile("Irrigation", "UpdateControllerCurrentUnits", m_intControllerNumber, 0, "Set default units for gateway.", 0, True, False, "", False, False)

            If m_objUnits Is Nothing Then
                m_objUnits = New cUnits
                With m_objUnits
                    .TemperatureUnit = _TemperatureUnit
                    .WeightUnit = _WeightUnit
                    .PressureUnit = _PressureUnit
                    .CapacityUnit = _CapcityUnit
                    .LengthUnit = _LengthUnit
                    .SpeedUnit = _SpeedUnit
                    .VolumeUnit = _VolumeUnit
                End With
            End If
        Else
            ' OrElse stops at the first differing unit. On this path, currentData must not be
            ' Nothing.
            If _TemperatureUnit <> currentData.TemperatureUnit OrElse _WeightUnit <> currentData.WeightUnit OrElse
                        _PressureUnit <> currentData.PressureUnit OrElse
                        _CapcityUnit <> currentData.CapacityUnit OrElse
                        _LengthUnit <> currentData.LengthUnit OrElse
                        _SpeedUnit <> currentData.SpeedUnit OrElse
                        _VolumeUnit <> currentData.VolumeUnit Then

                'Units are different.
                m_boolUnitsChanged = True

                _TemperatureUnit = currentData.TemperatureUnit
                _WeightUnit = currentData.WeightUnit

                _PressureUnit = currentData.PressureUnit
                _CapcityUnit = currentData.CapacityUnit
                _LengthUnit = currentData.LengthUnit
                _SpeedUnit = currentData.SpeedUnit
                _VolumeUnit = currentData.VolumeUnit

                Dim strNewUnits As String = String.Format("Temp: {0}, Weight: {1}, " &
                    "Pressure: {2}, " &
                    "Capacity: {3}, " &
                    "Length: {4}, " &
                    "Speed:{5}, " &
                    "Volume: {6}", _TemperatureUnit, _WeightUnit, PressureUnit, _CapcityUnit, _LengthUnit, _SpeedUnit, _VolumeUnit)
                WriteLoggerFile("cController_PlatinumPro", "UpdateControllerCurrentUnits", m_intControllerNumber, 0, "New units: " & strNewUnits, 0, True, False, "", False, False)

                m_objUnits = New cUnits
                With m_objUnits
                    .TemperatureUnit = _TemperatureUnit
                    .WeightUnit = _WeightUnit
                    .PressureUnit = _PressureUnit
                    .CapacityUnit = _CapcityUnit
                    .LengthUnit = _LengthUnit
                    .SpeedUnit = _SpeedUnit
                    .VolumeUnit = _VolumeUnit
                End With
            Else
                WriteLoggerFile("cController_PlatinumPro", "UpdateControllerCurrentUnits", m_intControllerNumber, 0, "Units did not changed.", 0, True, False, "", False, False)
                m_boolUnitsChanged = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' When the program signature changed, it reads the program install table, saves the signature
    ''' and rebuilds m_objProgramConfigData with the temperature unit it read. When the signature is
    ''' unchanged, the cached data from LoadIODevicesDefinition stays. The unit check runs in both
    ''' cases, and the function returns False on every path.
    ''' </summary>
    Private Function LoadControllrtInstallData() As Boolean
        If m_objConfigurator.SignatureHasChanged(SignatureType.ControllerProgram, "LoadControllrtInstallData") Then

            Dim ProgramInstallConfig As New ProgramInstallConfig
            ReadProgramConfigFromController(ProgramInstallConfig)

            If m_boolLoadConfigProcessSucceded Then
                Try
                    Me.m_objConfigurator.SaveSignature(SignatureType.ControllerProgram)
                    ' The program data the units are checked against, with the temperature unit read.
                    m_objProgramConfigData = New cProgramConfigData With {.TemperatureUnit = ProgramInstallConfig.ConfigData.TemperatureUnit}
                Catch ex As Exception
                    WriteErrorToFile("Irrigation", "LoadControllrtInstallData", m_intControllerNumber, 0, ex.ToString)
                    ' Any error in the save-and-rebuild step is logged and raised again as a
                    ' general exception for ReceiveOnce to catch.
                    Throw New Exception("While Copy Config Data to controller class!")
                End Try

            End If
        End If

        UpdateControllerCurrentUnits(m_objProgramConfigData)
        Return False
    End Function

    ''' <summary>
    ''' The parameter is untyped, so its members are bound at run time. The shared flag is both set
    ''' here and returned.
    ''' </summary>
    Private Function ReadProgramConfigFromController(ByRef ProgramConfigTable) As Boolean
        Try
            ProgramConfigTable.LoadMetadata = False
            'Init the table for genral reading
            ProgramConfigTable.InitializeTable(m_objTablesPreferencesInitiator)   'Initialize

            'Read the basic data only
            m_boolLoadConfigProcessSucceded = ProgramConfigTable.ReadData(m_intControllerNumber, 0)
            WriteLoggerFile("Irrigation", "ReadProgramConfigFromController", m_intControllerNumber, 0, "Read From Controller Its Program Configuration Data")

            If m_boolLoadConfigProcessSucceded Then
                ProgramConfigTable.CopyData(DataDirection.ReadFromDevice)
                Dim dtResult As New datagridTable
            End If

        Catch ex As Exception
            WriteErrorToFile("Irrigation", "ReadProgramConfigFromController", m_intControllerNumber, 0, ex.ToString)
            m_boolLoadConfigProcessSucceded = False
        End Try
        Return m_boolLoadConfigProcessSucceded

    End Function

    ''' <summary>
    ''' Loads the history column list. Later calls keep the list already loaded.
    ''' </summary>
    Public Overrides Sub ReadControllerExtraConfigurationData()
        LoadHistoryViewItemsListFromFile()
    End Sub

    ''' <summary>
    ''' Reads the signature table and passes the four signatures (system, program, IO map, factory
    ''' defaults) to one of two methods. After a signature change reported by the main screen,
    ''' UpdateAllSignatures compares them against the existing configurator. Otherwise
    ''' SetControllerSignatures replaces the configurator. A failed read or an exception returns
    ''' False and leaves the configurator as it was.
    ''' </summary>
    Public Overrides Function GetControllerSignature(Optional ByVal SignatureHasChange As Boolean = False) As Boolean
        Dim cmdSignature As New cSignature
        Dim cmsMsg As String = "Read Main Signatures (HARDWARE, IO, PROGRAM) From Controller"
        If SignatureHasChange Then
            cmsMsg &= " Due To New Signature Read In Main Screen"
        End If
        Try
            ' The shared initiator gets the signature table's size before InitializeTable, so the
            ' table is initialised with its own size.
            m_objTablesPreferencesInitiator.TableSize = cmdSignature.TableSize

            cmdSignature.InitializeTable(m_objTablesPreferencesInitiator)

            WriteLoggerFile("Irrigation", "GetControllerSignature", m_intControllerNumber, 0, cmsMsg, 0, True, True, "", False, False)

            If cmdSignature.ReadData(m_intControllerNumber) Then
                cmdSignature.CopyData(DataDirection.ReadFromDevice)
                If SignatureHasChange Then
                    UpdateAllSignatures(cmdSignature.GetSignature(SignatureType.ControllerSystem), _
                                        cmdSignature.GetSignature(SignatureType.ControllerProgram), _
                                        cmdSignature.GetSignature(SignatureType.ControllerIOMap), _
                                        cmdSignature.GetSignature(SignatureType.ControllerFactoryDefaults))

                Else
                    SetControllerSignatures(cmdSignature.GetSignature(SignatureType.ControllerSystem), _
                                            cmdSignature.GetSignature(SignatureType.ControllerProgram), _
                                            cmdSignature.GetSignature(SignatureType.ControllerIOMap), _
                                            cmdSignature.GetSignature(SignatureType.ControllerFactoryDefaults))
                End If
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            WriteErrorToFile("Irrigation", "GetControllerSignature", m_intControllerNumber, 0, ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills the shared initiator with the per-controller basics that tables receive when
    ''' initialised. The GetTableSizeAndVersion delegate is set through the base initiator type.
    ''' </summary>
    Public Overrides Sub InitTablePreferencesBasicData()
        m_objTablesPreferencesInitiator.IsBigEndian = _IsBigEndian
        m_objTablesPreferencesInitiator.DeviceID = m_intControllerNumber
        m_objTablesPreferencesInitiator.MemoryVersion = m_intControllerMemoryVersion
        m_objTablesPreferencesInitiator.DataForGUI = m_dsDataForGUI
        m_objTablesPreferencesInitiator.TableContainerAssemblyName = TablesAssemblyName()
        m_objTablesPreferencesInitiator.RelatedTablesObjectNames = m_listStrRelatedTablesObjectNames
        m_objTablesPreferencesInitiator.FuncCreateReferenceToTableObject = m_objFuncCreateReferenceToTableObject

        DirectCast(m_objTablesPreferencesInitiator, TablesPreferencesInitiator).GetTableSizeAndVersion = AddressOf Me.GetTableSizeAndVersion

        m_objTablesPreferencesInitiator.AllTablesMetadata = MDTTable
    End Sub

    Public Overrides Sub InitiateTablePreferences()
        Try
            ' Skips everything until program configuration is available. Errors are only logged.
            If m_objProgramConfigData Is Nothing Then Exit Sub
            SetTableUnitsSetting()

            SetTableInstallSetting()

        Catch ex As Exception
            WriteErrorToFile("Irrigation", "InitiateTablePreferences", m_intControllerNumber, 0, ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Unit settings come from the program data only while default units are not initialised. The
    ''' event manager is attached in a separate Try, so a failure in the units block does not stop
    ''' it.
    ''' </summary>
    Private Sub SetTableUnitsSetting()
        Try
            If Not m_boolIsDefaultUnitsWasInitialized Then
                m_objTablesPreferencesInitiator.CapacityUnit = m_objProgramConfigData.CapacityUnit
                m_objTablesPreferencesInitiator.LengthUnit = m_objProgramConfigData.LengthUnit
                m_objTablesPreferencesInitiator.PressureUnit = m_objProgramConfigData.PressureUnit
                m_objTablesPreferencesInitiator.TemperatureUnit = m_objProgramConfigData.TemperatureUnit
                m_objTablesPreferencesInitiator.WeightUnit = m_objProgramConfigData.WeightUnit
                m_objTablesPreferencesInitiator.ZeroPressure = m_objProgramConfigData.ZeroPressure
                m_objTablesPreferencesInitiator.SpeedUnit = m_objProgramConfigData.SpeedUnit
            End If

        Catch ex As Exception
            WriteErrorToFile("PlatinumPro", "SetTableUnitsSetting", m_intControllerNumber, 0, "m_objProgramConfigData is nothing!" & vbNewLine & ex.ToString)
        End Try

        Try
            m_objTablesPreferencesInitiator.EventManager = modGlobals.EventManagerObj
        Catch ex As Exception
            WriteErrorToFile("PlatinumPro", "SetTableUnitsSetting", m_intControllerNumber, 0, ex.ToString)
        End Try

    End Sub

    Private Sub SetTableInstallSetting()

    End Sub

    ''' <summary>
    ''' Disposes the related-object list left by the previous table before the Nothing check, so
    ''' even a rejected call clears it. It then initialises the table with that list and prepares
    ''' the view. For history tables, it hands the table to the history database manager, marks the
    ''' request so ReadTable uses the database, and starts the history read.
    ''' </summary>
    Protected Overrides Function CreateMenuFromTableObj(ByRef TableObj As SolnoLio.cTable, ByVal MenuID As Integer) As Boolean
        Utilities.DisposeObject(_TableRelatedObjectList)
        If TableObj Is Nothing Then Return False

        m_boolRequestForHistoryTable = False

        m_strRequestedTableMultiLanguageName = m_strRequestedTableKeyName

        TableObj.InitializeTable(m_objTablesPreferencesInitiator, _TableRelatedObjectList)

        PrepareToShowTable()

        If TableObj.IsHistoryTable Then
            Me.m_objHistoryDBManager.SetTable(TableObj, TableObj.TableName, TableObj.TableName)
            m_boolRequestForHistoryTable = True

            ' Only the HistoryAlarms request gets a fresh alarm holder. Other history tables leave
            ' the previous one in place.
            If m_strRequestedTableKeyName = "HistoryAlarms" Then m_objControllerAlarms = New cNetAlarm
            DirectCast(TableObj, SolnoLio.cHistoryTable).StartReadProcess()
            DirectCast(TableObj, SolnoLio.cHistoryTable).LogReadHistory = m_boolLogReadHistory

        End If

        Return True
    End Function

    ''' <summary>
    ''' History requests read from the history database instead of the device, and both the request
    ''' flag and the table's own history marker must be set. On a database error, the description of
    ''' the last recorded error is kept in m_strLastTableError. In every other case the base device
    ''' read runs.
    ''' </summary>
    Public Overrides Function ReadTable(ByVal TableObj As cTable) As Boolean
        If m_boolRequestForHistoryTable AndAlso TableObj.IsHistoryTable Then
            m_objHistoryDBManager.LoadHistoryTable()
            If m_objHistoryDBManager.ErrorExist Then
                m_strLastTableError = m_objHistoryDBManager.Errors(m_objHistoryDBManager.Errors.Count - 1).ErrorDescription
                Return False
            Else
                Return True
            End If
        Else
            Return MyBase.ReadTable(TableObj)
        End If
    End Function

    ''' <summary>
    ''' Forces the history path for ReadTable and starts the history read on the given table. The
    ''' key is cleared when a table is supplied. The table must be a cHistoryTable, or DirectCast
    ''' throws InvalidCastException.
    ''' </summary>
    Public Overrides Sub SetReferenceToHistoryCommand(ByRef _TableObj As cTable, ByRef RequestedTableKey As String)
        m_boolRequestForHistoryTable = True
        If Not _TableObj Is Nothing Then
            RequestedTableKey = ""
        End If


        DirectCast(_TableObj, SolnoLio.cHistoryTable).StartReadProcess()
        DirectCast(_TableObj, SolnoLio.cHistoryTable).LogReadHistory = m_boolLogReadHistory


        InitializeRequestedTableObject(_TableObj, m_strRequestedTableMultiLanguageName)
        PrepareToShowTable()
    End Sub

    ''' <summary>
    ''' Saves only after a complete group definition has loaded at least once in this instance.
    ''' </summary>
    Public Overrides Sub SaveDevicesDefintion()
        If Not m_objDevicesGroupsDefinition Is Nothing Then
            m_objDevicesGroupsManager.SaveDeviceDefinition()
        End If

    End Sub


    ''' <summary>
    ''' The device number comes from GetNumberFromString applied to the key's name. A positive
    ''' _DeviceNumber takes precedence, while 0 or the default -1 keep the number from the key.
    ''' </summary>
    Protected Overrides Function IsDeviceConnectedByMainScreenParameter(ByVal DeviceGroupName As String, ByVal MainScreenParamter As MainScreenParametersKeys, Optional ByVal _TypeOfIO As TypeOfIO = TypeOfIO.DIGITAL, Optional ByVal _DeviceNumber As Short = -1) As Boolean
        Dim Number As Short = GetNumberFromString(MainScreenParamter.ToString)

        If _DeviceNumber > 0 Then Number = _DeviceNumber

        Return m_objDevicesGroupsManager.IsDeviceConnected(DeviceGroupName, Number, _TypeOfIO)
    End Function

    ''' <summary>
    ''' Returns 0 without asking for a count when no device in the group is connected.
    ''' </summary>
    Protected Overrides Function GetTotalInstalledDevicesForGroup(ByVal DeviceGroupName As String, Optional ByVal _TypeOfIO As TypeOfIO = TypeOfIO.DIGITAL) As Integer
        If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected(DeviceGroupName, _TypeOfIO) Then
            Return m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup(DeviceGroupName, _TypeOfIO)
        Else
            Return 0
        End If

    End Function

    Protected Overrides Function GetConnectedDeviceNumber(ByVal DeviceGroupName As String, ByVal OrderNumber As Short) As Integer
        Return m_objDevicesGroupsManager.ConnectedDeviceNumber(DeviceGroupName, OrderNumber)

    End Function

    Protected Overrides Function CheckRelayGroupExisiting(ByVal Relay_Group As RelayGruop) As RelayGroupExistingStatus
        Return Nothing

    End Function

    ''' <summary>
    ''' Returns a default Boolean, which is False.
    ''' </summary>
    Public Overrides Function CheckPassword(Optional ByVal fromSystemLock As Boolean = False) As Boolean

        Return New Boolean

    End Function

    ''' <summary>
    ''' Passed to the initiator as TableContainerAssemblyName in InitTablePreferencesBasicData.
    ''' </summary>
    Public Overrides Function TablesAssemblyName() As String
        Return "Irrigation"
    End Function

    ''' <summary>
    ''' Runs its body only while the list is Nothing. It reads IrrigationHistoryItems.xml from
    ''' DBFolder and collects the MemoryVersion numbers in ascending order. It picks the
    ''' controller's memory version if listed, otherwise the highest listed one below it. The values
    ''' of the children of the Controller_Type element whose name attribute contains this controller
    ''' type become the history columns. If the file load fails, it exits early with the list empty
    ''' and not passed to the initiator.
    ''' </summary>
    Private Sub LoadHistoryViewItemsListFromFile()
        If m_listStrHistoryViewItems Is Nothing Then
            m_listStrHistoryViewItems = New List(Of String)

            Dim fileMapping As XElement = Nothing
            Dim nodeController_Type As IEnumerable(Of String) = Nothing
            Dim nodeTotal_Temperature_Sensors As IEnumerable(Of Integer) = Nothing
            Dim listNodeTotal_Temperature_Sensors As List(Of Integer) = Nothing

            Dim intCurrentMemoryVer As Short = CShort(m_intControllerMemoryVersion)
            Dim intMaxMatchMemoryVer As Short = 0
            Try
                fileMapping = XElement.Load(DBFolder & "IrrigationHistoryItems.xml")
                nodeTotal_Temperature_Sensors = From x In fileMapping.Elements("MemoryVersion").ToList
                                                Select CInt(x.Attribute("number").Value)
                If Not nodeTotal_Temperature_Sensors Is Nothing Then
                    listNodeTotal_Temperature_Sensors = nodeTotal_Temperature_Sensors.ToList
                    listNodeTotal_Temperature_Sensors.Sort()
                End If
            Catch ex As Exception
                Exit Sub
            End Try

            ' Example: versions 2, 5 and 9 with a controller at 7. Since 7 is not listed, the
            ' ascending scan keeps the last value below 7, giving 5. A controller at 5 matches
            ' exactly. A controller below every listed version leaves the match at 0.
            If listNodeTotal_Temperature_Sensors.Contains(ControllerInfo.ControllerMemoryVersion) Then
                'Exact 
                intMaxMatchMemoryVer = CShort(ControllerInfo.ControllerMemoryVersion)
            Else
                For i As Short = 0 To listNodeTotal_Temperature_Sensors.Count - 1
                    If listNodeTotal_Temperature_Sensors(i) < ControllerInfo.ControllerMemoryVersion Then
                        intMaxMatchMemoryVer = CShort(listNodeTotal_Temperature_Sensors(i))
                    End If
                Next
            End If

            Dim intHighestMemVer As Integer = -1

            Try
                For i As Integer = listNodeTotal_Temperature_Sensors(listNodeTotal_Temperature_Sensors.Count - 1) To 1 Step -1
                    ' Filters on the text of the name attribute containing the controller type
                    ' string, and takes each child element's value as a column name.
                    nodeController_Type = (From o In fileMapping.Elements("MemoryVersion").Where(Function(x) x.Attribute("number").Value = intMaxMatchMemoryVer).Elements("Controller_Type").Where(Function(z) z.Attribute("name").ToString.Contains(ControllerInfo.strControllerType)).Elements().ToList()
                                           Select o.Value).OfType(Of String)()

                    If nodeController_Type IsNot Nothing AndAlso nodeController_Type.Count > 0 Then
                        ' Takes the total_temperature_sensors attribute, splits it on commas and
                        ' keeps the first entry that mentions this controller type. The text after
                        ' "=" is parsed as a number; for example, "X=12" gives 12. An empty entry
                        ' leaves the number at -1.
                        Dim dd As String = fileMapping.Elements("MemoryVersion").Where(Function(x) x.Attribute("number").Value = intMaxMatchMemoryVer).Elements("Controller_Type").Where(Function(z) z.Attribute("name").ToString.Contains(ControllerInfo.strControllerType)).Attributes("total_temperature_sensors").ElementAtOrDefault(0).Value.Split(","c).ToList().Where(Function(att) att.ToString.Contains(ControllerInfo.strControllerType)).FirstOrDefault

                        If dd = "" Then
                            Exit For
                        Else
                            intHighestMemVer = CInt(dd.Substring(dd.IndexOf("=") + 1))
                            Exit For
                        End If

                    End If
                Next
                ' Any failure in this block, such as an empty version list, no matching element or
                ' a missing attribute, lands in the fallback below.
                m_listStrHistoryViewItems = nodeController_Type.ToList()
            Catch exInner As Exception
                'File Corruption
                If m_listStrHistoryViewItems.Count = 0 Then
                    ' Used only when nothing was collected before the failure, so a partly read
                    ' list is kept.
                    m_listStrHistoryViewItems = New List(Of String)({"HISTORY_DATE",
                                                                     "HISTORY_TIME",
                                                                     "TEMP_AVG",
                                                                     "TEMP_1",
                                                                     "TEMP_2",
                                                                     "TEMP_3",
                                                                     "TEMP_4",
                                                                     "TEMP_5",
                                                                     "TEMP_6",
                                                                     "TEMP_7",
                                                                     "TEMP_8",
                                                                     "HUMIDITY_AVG",
                                                                     "HUMIDITY_1",
                                                                     "HUMIDITY_2",
                                                                     "HUMIDITY_3",
                                                                     "HUMIDITY_4",
                                                                     "HUMIDITY_5",
                                                                     "HUMIDITY_6",
                                                                     "HUMIDITY_7",
                                                                     "HUMIDITY_8",
                                                                     "EC",
                                                                     "PH",
                                                                     "EC_PRE_CONTROL",
                                                                     "OUTSIDE_TEMP_MIN",
                                                                     "OUTSIDE_TEMP_AVG",
                                                                     "OUTSIDE_TEMP_MAX",
                                                                     "OUTSIDE_HUMIDITY_MIN",
                                                                     "OUTSIDE_HUMIDITY_AVG",
                                                                     "OUTSIDE_HUMIDITY_MAX",
                                                                     "WIND_SPEED_AVG",
                                                                     "WIND_SPEED_MAX",
                                                                     "WIND_DIRECTION_AVG",
                                                                     "RAIN_STATUS",
                                                                     "DAILY_RAIN",
                                                                     "RAIN_FLOW",
                                                                     "RADIATION_AVG",
                                                                     "RADIATION_SUM",
                                                                     "PRESSURE_IN_MIN",
                                                                     "PRESSURE_IN_AVG",
                                                                     "PRESSURE_IN_MAX",
                                                                     "PRESSURE_OUT_MIN",
                                                                     "PRESSURE_OUT_AVG",
                                                                     "PRESSURE_OUT_MAX",
                                                                     "DELTA_PRESSURE_MIN",
                                                                     "DELTA_PRESSURE_AVG",
                                                                     "DELTA_PRESSURE_MAX",
                                                                     "VPD_AVG",
                                                                     "VPD_SUM",
                                                                     "EC_DRAIN_1",
                                                                     "EC_DRAIN_2",
                                                                     "EC_DRAIN_3",
                                                                     "EC_DRAIN_4",
                                                                     "EC_DRAIN_5",
                                                                     "EC_DRAIN_6",
                                                                     "EC_DRAIN_7",
                                                                     "EC_DRAIN_8",
                                                                     "ANALOG_SENSOR_1",
                                                                     "ANALOG_SENSOR_2",
                                                                     "ANALOG_SENSOR_3",
                                                                     "ANALOG_SENSOR_4",
                                                                     "ANALOG_SENSOR_5",
                                                                     "ANALOG_SENSOR_6",
                                                                     "ANALOG_SENSOR_7",
                                                                     "ANALOG_SENSOR_8",
                                                                     "ANALOG_SENSOR_9",
                                                                     "ANALOG_SENSOR_10",
                                                                     "ANALOG_SENSOR_11",
                                                                     "ANALOG_SENSOR_12",
                                                                     "ANALOG_SENSOR_13",
                                                                     "ANALOG_SENSOR_14",
                                                                     "ANALOG_SENSOR_15",
                                                                     "ANALOG_SENSOR_16",
                                                                     "ANALOG_SENSOR_17",
                                                                     "ANALOG_SENSOR_18",
                                                                     "ANALOG_SENSOR_19",
                                                                     "ANALOG_SENSOR_20",
                                                                     "ANALOG_SENSOR_21",
                                                                     "ANALOG_SENSOR_22"})
                End If

                ' When no sensor figure was read, a fixed value is chosen by matching text in the
                ' controller type name.
                If intHighestMemVer = -1 Then
                    If m_enumControllerType.ToString.Contains("PLATINUM_PLUS_PRO") Then
                        intHighestMemVer = 36
                    ElseIf m_enumControllerType.ToString.Contains("AC2000") Then
                        intHighestMemVer = 6
                    Else
                        intHighestMemVer = 18
                    End If
                End If

            End Try

            Dim intAnalogSensorsCount As Integer = m_listStrHistoryViewItems.Count


            ' The initiator receives this list, so tables initialised afterwards see these column
            ' names.
            m_objTablesPreferencesInitiator.HistoryViewItems = m_listStrHistoryViewItems

        End If

    End Sub

    Public Overrides Sub SetGroupNameToDevices()

    End Sub

    Protected Overrides Sub UpdateOverviewStatusData()

    End Sub

    Public Overrides Sub FillDashboard_OverviewInfoInRow(ByRef dataRow As DataRow, ByRef Alarms As List(Of clsAlarm), listColumns As List(Of String), DashboardUnits As UnitsHolder)

    End Sub
    Public Overrides Sub FillOverviewInfoInRow(ByRef dataRow As DataRow, ByRef Alarms As List(Of clsAlarm), listColumns As List(Of String), DashboardUnits As UnitsHolder)

    End Sub

    Public Overrides Sub FillDashboardInfoInRow(ByRef dataRow As DataRow, ByRef Alarms As List(Of clsAlarm), listColumns As List(Of String), DashboardUnits As UnitsHolder)

    End Sub

    Public Overrides Sub ShowReminder(tempReminder As Object, ByRef tempReminderStatus As Object)

    End Sub

    Public Overrides Sub ShowWarning(tempReminder As Object, ByRef WarningStatus As Object)

    End Sub

    ''' <summary>
    ''' Returns a fully read table chosen by class, and its grid data through OutTableData. When
    ''' caching is allowed and the class has a menu ID other than -1, a cached table that converts
    ''' to grid form is returned without contacting the device. Otherwise a new table is created,
    ''' initialised, sized from the controller if needed, and read (history tables from the
    ''' database). Related tables are read on request, and the result is converted. Any failed step
    ''' returns Nothing.
    ''' </summary>
    Private Function GetFullTableByClassType(TableType As Type, ByRef OutTableData As datagridTable, ByVal ReadRelatedTable As Boolean, ByVal GetFromCacheIfAvaliable As Boolean) As cTable

        Dim TableName As String = TableType.Name

        Dim MenuID As Integer = MenuManager.GetMenuIDByClassName(TableName)

        If GetFromCacheIfAvaliable AndAlso CacheTableManager IsNot Nothing AndAlso MenuID <> -1 Then
            Dim CachedTable As cTable = CacheTableManager.GetCacheMenuTableObjectIfAvailable(MenuID)
            If Not CachedTable Is Nothing Then
                OutTableData = New datagridTable
                OutTableData.Initialize(New DataTable())

                ' Converts into the supplied grid in English. If conversion fails, execution falls
                ' through to a fresh read.
                If Me.ConvertTableRawDataToGridView(CachedTable, False, OutTableData, Lang.English) Then
                    Return CachedTable
                End If

            End If
        End If

        Dim TableObj As cTable = CreateTableObject(TableName)
        ' The related-object list is disposed before the Nothing check, as in
        ' CreateMenuFromTableObj.
        Utilities.DisposeObject(_TableRelatedObjectList)
        If TableObj Is Nothing Then
            Return Nothing
        End If

        m_boolRequestForHistoryTable = False

        m_strRequestedTableMultiLanguageName = m_strRequestedTableKeyName

        TableObj.InitializeTable(m_objTablesPreferencesInitiator, _TableRelatedObjectList)

        ' The GUI data table is reused across calls and renamed to the class name before the data
        ' holder is reinitialised.
        If m_dtDataForGUI Is Nothing Then m_dtDataForGUI = New DataTable
        m_dtDataForGUI.TableName = TableType.Name
        InitDataHolderObject(m_dtDataForGUI)

        PrepareToShowTable()

        If TableObj.IsHistoryTable Then
            Me.m_objHistoryDBManager.SetTable(TableObj, TableObj.TableName, TableObj.TableName)
            m_boolRequestForHistoryTable = True

            If m_strRequestedTableKeyName = "HistoryAlarms" Then m_objControllerAlarms = New cNetAlarm
            DirectCast(TableObj, SolnoLio.cHistoryTable).StartReadProcess()
            DirectCast(TableObj, SolnoLio.cHistoryTable).LogReadHistory = m_boolLogReadHistory

        End If

        If TableObj.ReadTableSizeFromController Then
            If Not GetCommandSize(TableObj) Then Return Nothing
        End If

        If ReadTable(TableObj) Then
            If ReadRelatedTable Then
                If Not TableObj.RelatedObjects Is Nothing AndAlso TableObj.RelatedObjects.Count > 0 Then
                    If Not TableObj.ReadRelatedTables() Then Return Nothing
                End If
            End If

            ' The conversion gets Nothing as its target. The result is then copied from
            ' m_dtObjTableData into a new datagridTable for the caller.
            If Not ConvertTableRawDataToGridView(TableObj, False, Nothing, Lang.English) Then Return Nothing
            OutTableData = New datagridTable
            OutTableData.Initialize(New DataTable())
            OutTableData.Copy(m_dtObjTableData.TheDataTable)
        Else
            Return Nothing
        End If

        ' A fresh read replaces the cache entry for its menu. Classes without a menu ID are never
        ' cached.
        If GetFromCacheIfAvaliable AndAlso CacheTableManager IsNot Nothing Then
            'OK, this can always replace the cached table with the new one (an option is to make sure that the cached and new table are identical)
            If MenuID <> -1 Then
                CacheTableManager.RemoveCachedMenu(MenuID)
                CacheTableManager.SetCacheMenuTableObject(MenuID, TableObj)
            End If
        End If

        Return TableObj

    End Function

    ''' <summary>
    ''' Same steps as GetFullTableByClassType, without the cache or the grid conversion. After a
    ''' successful read, CopyData fills the table's fields and the table is returned; any failed
    ''' step returns Nothing.
    ''' </summary>
    Private Function GetTableByClassType(TableType As Type, ByVal ReadRelatedTable As Boolean) As cTable

        Dim TableName As String = TableType.Name

        Dim TableObj As cTable = CreateTableObject(TableName)
        Utilities.DisposeObject(_TableRelatedObjectList)
        If TableObj Is Nothing Then
            Return Nothing
        End If

        m_boolRequestForHistoryTable = False

        m_strRequestedTableMultiLanguageName = m_strRequestedTableKeyName

        TableObj.InitializeTable(m_objTablesPreferencesInitiator, _TableRelatedObjectList)

        If m_dtDataForGUI Is Nothing Then m_dtDataForGUI = New DataTable
        m_dtDataForGUI.TableName = TableType.Name
        InitDataHolderObject(m_dtDataForGUI)

        PrepareToShowTable()

        If TableObj.IsHistoryTable Then
            Me.m_objHistoryDBManager.SetTable(TableObj, TableObj.TableName, TableObj.TableName)
            m_boolRequestForHistoryTable = True

            If m_strRequestedTableKeyName = "HistoryAlarms" Then m_objControllerAlarms = New cNetAlarm
            DirectCast(TableObj, SolnoLio.cHistoryTable).StartReadProcess()
            DirectCast(TableObj, SolnoLio.cHistoryTable).LogReadHistory = m_boolLogReadHistory

        End If

        If TableObj.ReadTableSizeFromController Then
            If Not GetCommandSize(TableObj) Then Return Nothing
        End If

        If ReadTable(TableObj) Then
            If ReadRelatedTable Then
                If Not TableObj.RelatedObjects Is Nothing AndAlso TableObj.RelatedObjects.Count > 0 Then
                    If Not TableObj.ReadRelatedTables() Then Return Nothing
                End If
            End If
            TableObj.CopyData(DataDirection.ReadFromDevice)
        Else
            Return Nothing
        End If

        Return TableObj

    End Function

    ''' <summary>
    ''' Reads the alarm-reset table first, so the fields other than Reset are sent back with the
    ''' values read. It then sets Reset to 2 and transmits. Returns True only if the transmit
    ''' succeeds; errors are logged and return False.
    ''' </summary>
    Public Overrides Function StopSiren() As Boolean
        Try
            Dim tableObj As New PlatinumPro.AlarmReset
            tableObj.InitializeTable(m_objTablesPreferencesInitiator)
            tableObj.ReadData(m_intControllerNumber)
            tableObj.Reset = 2
            tableObj.CopyData(DataDirection.WriteToDevice)
            If tableObj.TransmitData(m_intControllerNumber) Then Return True
            Return False
        Catch ex As Exception
            WriteErrorToFile("cControl_PlatinumPro", "StopSiren", m_intControllerNumber, 0, "Couldn't stop siren due to an error: " & ex.ToString)
            Return False
        End Try
    End Function

    Public Overrides Function GetUsers() As List(Of clsUser)
        Dim listUser As New List(Of clsUser)


        Return Nothing

    End Function

    Private Sub DashboardFillTempCurve(ByRef dataRow As DataRow, ByVal DashboardUnits As UnitsHolder)

    End Sub

    Private Sub DashboardFillHeatersTotal(ByRef dataRow As DataRow, ByVal DashboardUnits As UnitsHolder)

    End Sub

    Private Sub DashboardFillAlarmsSettings(ByRef dataRow As DataRow, ByVal DashboardUnits As UnitsHolder)

    End Sub

    ''' <summary>
    ''' Scans rows in order and returns the index of the last row whose day has not passed the
    ''' current growth day. The scan stops at the first day greater than m_intGrowthDay or equal to
    ''' 0, and rows after that are not examined. Example: days 1, 5 and 10 with growth day 7 give
    ''' result 1, because rows 0 and 1 qualify and 10 stops the scan. An empty table, or a first day
    ''' of 0 or above the growth day, gives -1.
    ''' </summary>
    Private Function FindTodayRowByDay(ByVal dtTable As datagridTable, ByVal dayColumnName As String) As Integer
        Dim TodayRow As Integer = -1
        For i As Integer = 0 To dtTable.TheDataTable.Rows.Count - 1
            Dim day As Integer = CInt(dtTable.Item(i, dayColumnName))
            If day > m_intGrowthDay OrElse day = 0 Then
                Exit For
            End If
            TodayRow = i
        Next
        Return TodayRow
    End Function
End Class
