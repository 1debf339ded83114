' Holds the state that every concrete controller class shares: unit settings, version and identity
' data, main-screen data sets, password and lock flags, and references to table and menu helpers.
' Version and identity setters copy each value into m_structControllerInfo and restamp its type,
' so ControllerInfo stays in step with the separate fields. SetControllerVersion normalises the
' type and version the device reports, and LoadControllerCommandsData uses those values to build
' the command XML that GetTableSizeAndVersion later reads. So version setup comes first, then
' command loading, then table lookups. Derived classes supply main-screen creation and reading,
' table selection and transmit checks through the MustOverride members.
Option Explicit On
Imports System.Linq
Imports System.Xml.Linq
Imports DalnoMex
Imports Microsoft.VisualBasic
Imports DevicesGroupsManager.cDevicesGroupsManager
Imports AC2000_Broiler.XMLController
Imports AC2000_Broiler
Imports AC2000_Breeder
Imports System.ComponentModel

Partial Public MustInherit Class cController

    Protected PRESSURE_SENSOR_FAILED_CODE As Short = 117
    Protected SELECTED_HOUSE_UNITS_TABLE As Object = "SelectedHouseUnits"
    Protected _TemperatureUnit As TempUnits
    Protected _WeightUnit As WeightUnits
    Protected _PressureUnit As PressureUnits
    Protected _CapcityUnit As CapcityUnits
    Protected _LengthUnit As LengthUnits

    Protected _SpeedUnit As SpeedUnits
    Protected _RainUnit As RainUnits
    Protected _VolumeUnit As VolumeUnits
    ''' <summary>
    ''' Returns m_objUnits as stored; the field has no initializer, so the result is Nothing until
    ''' something assigns it.
    ''' </summary>
    Public ReadOnly Property Units() As SolnoLio.cUnits
        Get
            Return m_objUnits
        End Get
    End Property

    Protected _ZoneInletOperationMode As DalnoMex.ZoneInletOperationMode
    Protected m_objUnits As SolnoLio.cUnits
    Protected m_objTablesPreferencesInitiator As Object
    ''' <summary>
    ''' Starts as Nothing; ClearTableRelatedObjectsList creates it on first use and empties it on
    ''' later calls.
    ''' </summary>
    Protected _TableRelatedObjectList As List(Of Object)
    Protected m_objTablesConfigurator As Object
    ''' <summary>
    ''' Rebuilt on each LoadControllerCommandsData call and read by GetTableSizeAndVersion; Nothing
    ''' until the first load.
    ''' </summary>
    Private m_objControllerCommandsData As XElement
 
    Protected m_arrayEnumHumiditySensorsStatus() As EXIST_STATUS
    ''' <summary>
    ''' Collections created at declaration are non-Nothing from construction onward, so callers can
    ''' add to them without a null check.
    ''' </summary>
    Protected m_listIntTemperatureSensorsRead As New List(Of Short)
    Protected _DisplayTableSetParameters As Boolean = False
    Protected _TableRelatedObjectListForSaveSetting As MyCol
    Protected m_objMainScreenParametersManager As clsMainScreenParametersManager
    Protected m_listMainScreenParametersNames As New List(Of String)
    Protected m_objListSettingTablesList As New List(Of SolnoLio.cTable)
    Protected m_boolTablesAreReadOnly As Boolean = False
    Protected m_objMainScreen As Object
    Private m_enumMainScreenReadResult As Communication.ProtocolError
    Protected m_objFastMainScreen As PlatinumPro.FastMainScreen
    Protected m_listStrDevicesGroupString As SortedDictionary(Of Byte, String)

    Protected m_boolSupportSignatureBL As Boolean = False
    Protected m_dtDataForGUI As DataTable
    Protected m_dtDataMainScreenForGUI As DataTable
    Protected m_dtDataFastMainScreenForGUI As DataTable
    Protected m_dsDataForGUI As DataSet
    Protected m_dtErrorsForGUI As DataTable
    ''' <summary>
    ''' Created empty at declaration, so MainScreenData and FastMainScreenData return an empty copy
    ''' rather than failing before any read.
    ''' </summary>
    Protected m_dsMainScreenTouchData As New DataSet
    Protected m_dsFastMainScreenTouchData As New DataSet
    ''' <summary>
    ''' Map between DataRow in the main screen and the strDeviceGroup
    ''' </summary>
    Protected m_listMainScreenParameterToDeviceGroup As New Dictionary(Of MainScreenParametersKeys, String)

    ''' <summary>
    ''' Only the constructor that takes a message assembly points this at CreateTableObject; the
    ''' parameterless constructor leaves it Nothing.
    ''' </summary>
    Protected m_objFuncCreateReferenceToTableObject As Func(Of String, SolnoLio.cTable)
    Protected m_boolIsDefaultUnitsWasInitialized As Boolean
    Protected m_objTablesSignatures As SolnoLio.TablesSignatures
    Protected m_listOfUnUsedMainScreenRows As String()
    Protected bk As DevicesGroupsManager.cDevicesGroupsManager
    Protected m_dtObjTableData As New datagridTable
    Protected dogTableSet As New datagridTable
    Private dogFormatSet As New datagridFormat
    Protected m_objDgDisplayForSetForm As datagridDisplay
    Protected m_intColumnIndexInMainScreenGrid As Byte
    Protected m_intControllerNumber As Byte
    Protected m_enumControllerType As ControllerType
    Protected m_intFlockNumber As Integer '4.1.19
    Protected m_intGrowthDay As Short
    Protected m_strHouseName As String
    Protected m_intControllerCurrentSetTemperature As Single ' Single
    Protected m_intControllerReferenceSetTemperature As Single ' Single
    Protected m_floatTemperatueReminderChange As Single
    Protected m_strControllerVersion As String
    Protected m_objControllerInfo As ControllerInfo
    Protected m_boolSaveAndLoadEnabeld As Boolean = False
    Protected m_intLastReminderDay As Short
    ''' <summary>
    ''' VB array bounds are inclusive, so this holds two elements, indices 0 and 1.
    ''' </summary>
    Protected m_arraySngTotalFeedInventory(1) As Single
    Protected m_enumVentMode As VentMode
    Protected m_enumBaseSmartType As SmartType
    Protected _ScaleMode As ScaleMode = ScaleMode.None
    Protected m_enumEmptyHouse As YES_NO
    Protected m_boolArmControllerType As Boolean = False
    Protected m_enumPressureCardFailed As YES_NO
    Protected _ZeroPressure As Single
    Protected m_intGrowingZone As Byte
    Protected m_enumMinimumVentilation As YES_NO
    Protected m_enumNaturalVentilation As NaturalVent
    Protected m_enumTunnelVentilation As YES_NO
    Protected _SetTempReminder As Single ' Control_sett_temp_reminde_teperature Return to After  Single
    Protected _RelayTestStatus As RelayTestStaus
    Protected m_intArrayEmergencyCardSlotLocation As New List(Of Integer)
    Protected _RelaysStatus() As RelayStatus
    Protected m_arrayObjAnalogOutput As New List(Of Object)
    Protected _RelayExtensionExist As Boolean
    Protected _NOFWeatherStation As Byte
    Protected _NumberOfAnalogInputCards As Byte = 1

    Protected m_structDeviceGroupInfo As DeviceManager.structDeviceGroupAttribute
    Protected m_ByteFeedByQuantity As YES_NO
    Protected m_enumProductionType As PP_ProductionType
    Protected m_boolLoadConfigProcessSucceded As Boolean
    Protected m_boolIs_THI As YES_NO
    Protected m_objMainScreenDGTable As New datagridTable
    Protected m_objFastMainScreenDGTable As New datagridTable
    Protected _TimeOfMainScreenFirstFailor As DateTime
    ''' <summary>
    ''' Exposed through MainScreenFailedNum; the constructor that takes a message assembly sets it
    ''' back to zero.
    ''' </summary>
    Private _MainScreenFailorsCounter As Long
    ''' <summary>
    ''' Property get the times that the reading the main screen failed
    ''' </summary>
    Public Property MainScreenFailedNum() As Long
        Get
            Return _MainScreenFailorsCounter
        End Get
        Set(ByVal value As Long)
            _MainScreenFailorsCounter = value
        End Set
    End Property

    Protected m_objTimeOfMainScreenReadError As DateTime
    Protected _CustomizeMainScreen As Boolean
    Public Property ErrorReadingMainScreen() As Boolean = False

    Protected m_objControllerLayout As clsControllerLayoutParser
    Protected m_objMenu As cMenu
    Protected m_objMenuManager As clsMenuManager
    Protected m_boolRequestForHistoryTable As Boolean = False
    Protected _IsBigEndian As Boolean     'JSON Related
    Protected _ProtocolVersion As Integer
    Protected m_structDebug As DebugAdvanceGrowthDaySetting
    ''' <summary>
    ''' Declared with upper bound 6, so it holds seven Short values, indices 0 through 6.
    ''' </summary>
    Protected control_pass(6) As Short
    Protected main_password As Short
    Protected _PasswordRequired As Boolean = False
    Protected m_objControllerAlarms As SolnoLio.cNetAlarm
    Protected password_level As PasswordLevel
    Protected read_relay_extension As Boolean    'its involved in the process of reading realys extension
    Protected m_intAverageTemperatureGridIndex As Integer    'for broiler & breeder
    Protected repeat_transmitions As Short
    Protected OffLineTables As Collection
    Protected m_structControllerInfo As New ControllerInfo
    Protected m_intControllerVerMajor As Byte
    Protected m_intControllerVerMinor As Byte
    Protected m_intControllerVerRevision As Byte
    Protected m_intControllerMemoryVersion As Integer
    Protected IsRSW2Type As Byte
    Protected m_floatTargetPressure As Single
    Protected m_objCommincationMessageAssembly As Object
 
    Protected m_boolIsOnMainScreen As Boolean
    ''' <summary>
    ''' 3.5.10.50
    ''' </summary>
    Protected m_boolIsControllerLocked As Boolean = False
    ''' <summary>
    ''' property that express of the Controller is locked because of an event is on
    ''' </summary>
    Protected m_boolIsControllerLockedEvent As Boolean = False
    ''' <summary>
    ''' Return/set that Controller is locked because of an event is on
    ''' </summary>
    Public Property IsControllerLockedEvent() As Boolean
        Get
            Return m_boolIsControllerLockedEvent
        End Get
        Set(ByVal value As Boolean)
            m_boolIsControllerLockedEvent = value
        End Set
    End Property

    Protected m_PCHistoryTableIndex As Integer = 0
    Protected m_strTableSignature As String
    ''' <summary>
    ''' Starts at the enum's zero value.
    ''' </summary>
    Protected m_enumHistoryTableReadState As ReadWriteTablesStates = 0
    Protected m_strRequestedTableKeyName As String
    Protected m_strRequestedTableMultiLanguageName As String
    Protected Const EXIST As Boolean = True
    Protected m_boolLogReadHistory As Boolean = False
    Protected m_objHistoryDBManager As clsHistoryTableReadManager
    Protected m_boolRelaytedTableAdded As Boolean
    Public IsSupportHistoryDatabase As Boolean
    ''' <summary>
    ''' Each derived class must state how its metadata is loaded; this class cannot be instantiated
    ''' without it.
    ''' </summary>
    Protected MustOverride ReadOnly Property MetadataType() As DataLoadingType


    Protected m_boolIsWeb As Boolean
    Protected m_controllerTime As Date
    Protected m_strLastTableError As String
    Friend CacheTableManager As clsTablesManager
    ''' <summary>
    ''' Filled by both constructors with every value of the Lang enum.
    ''' </summary>
    Private m_arrLanguages() As Lang
    Protected m_objAlarmsLangCol As LanguageCollection
    ''' <summary>
    ''' Being Shared, a single object exists for all controller instances, so anything that locks on
    ''' it serialises across every controller, not per controller.
    ''' </summary>
    Protected Shared m_objLockReadLanguage As New Object
    Public m_objDevicesGroupsManager As DevicesGroupsManager.cDevicesGroupsManager
    ''' <summary>
    ''' Reached through the Overridable LevelControl property, so an override can replace this
    ''' storage.
    ''' </summary>
    Private _LevelControl As DalnoMex.LevelControl
    Protected m_boolIsFeedByQuantity As Boolean
    Protected m_boolIsRestictedFeed As Boolean
    Protected m_enumLengthUnit As Byte
    Protected m_intSecondselpsedFromReconnectStartTime As Integer
 
#Region "constructor"
    ''' <summary>
    ''' Only the language list is filled here; other fields keep their declaration initializers and
    ''' the table-creation delegate stays Nothing.
    ''' </summary>
    Public Sub New()
        ' Enum.GetValues returns an Array of every Lang value, so the list grows automatically
        ' when the enum gains a member.
        m_arrLanguages = System.Enum.GetValues(GetType(Lang))
    End Sub

    ''' <summary>
    ''' Stores the message assembly, resets counters and flags, and wires the table-creation
    ''' delegate; use this overload when tables must be created through
    ''' m_objFuncCreateReferenceToTableObject.
    ''' </summary>
    Public Sub New(ByVal _objCommincationMessageAssembly As Object)
        m_arrLanguages = System.Enum.GetValues(GetType(Lang))

        m_objCommincationMessageAssembly = _objCommincationMessageAssembly
        _NOFWeatherStation = 0
        repeat_transmitions = 0
        _MainScreenFailorsCounter = 0
        m_boolLogReadHistory = False
        ' Replaces the instance created by the field initializer, so ControllerInfo starts from
        ' default values here as well.
        m_structControllerInfo = New ControllerInfo
        m_objFuncCreateReferenceToTableObject = AddressOf CreateTableObject
        IsSupportHistoryDatabase = False

    End Sub


#End Region
#Region "Property"
  
    ''' <summary>
    ''' Property that indicates whether the relay card is installed in the house.
    ''' When it is make sure all the operations are doing twice as much
    ''' </summary>
    Public Overridable ReadOnly Property IsEmergencyCardsInstalled() As Boolean
        Get
            ' Base value; a derived class must override this for the property to report installed
            ' cards.
            Return False
        End Get
    End Property

    Protected m_boolUnitsChanged As Boolean
    Public ReadOnly Property IsUnitsChanged() As Boolean
        Get
            Return m_boolUnitsChanged
        End Get
    End Property

    ''' <summary>
    ''' 3.5.50
    ''' </summary>
    Public Property ControllerLocked() As Boolean
        Get
            Return m_boolIsControllerLocked
        End Get
        Set(ByVal value As Boolean)
            If value = False Then
                IsControllerLockedEvent = False
            End If
            m_boolIsControllerLocked = value
        End Set
    End Property

    Friend Overridable ReadOnly Property ControllerSignatureChanged() As Boolean
        Get
            ' The base class never reports a signature change; only an override can return True.
            Return False
        End Get
    End Property

    Friend Overridable ReadOnly Property ControllerSystemSignatureChanged() As Boolean
        Get
            Return False
        End Get
    End Property
    Friend Overridable ReadOnly Property ControllerProgramSignatureChanged() As Boolean
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Return the Main screen object
    ''' </summary>
    Public Overridable ReadOnly Property MainScreen() As Object
        Get
            Return m_objMainScreen
        End Get
    End Property
    Public Overridable ReadOnly Property FastMainScreen() As Object
        Get
            Return m_objFastMainScreen
        End Get
    End Property

    Friend ReadOnly Property SupportSignatureBL() As Boolean
        Get
            Return m_boolSupportSignatureBL
        End Get
    End Property

    ''' <summary>
    ''' Property return if the load config process success
    ''' The test could be verify if the m_intLastReminderDay is set
    ''' </summary>
    Public ReadOnly Property LoadConfigProcessSucceded() As Boolean
        Get
            ' Returns the stored flag only; this class does not set it, so it stays False unless a
            ' derived class does.
            Return m_boolLoadConfigProcessSucceded
        End Get
    End Property
    Public Overridable ReadOnly Property IsBreeder() As Boolean
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property TablesPreferencesInitiatorObj() As Object
        Get
            Return m_objTablesPreferencesInitiator
        End Get
    End Property

    Public Property IsBigEndian() As Boolean
        Get
            Return _IsBigEndian
        End Get
        Set(ByVal value As Boolean)
            _IsBigEndian = value
        End Set
    End Property

    ''' <summary>
    ''' Each version setter writes its own field, mirrors the value into m_structControllerInfo, and
    ''' restamps the struct's ControllerType from the current m_enumControllerType, so the struct
    ''' keeps the type that was current at the last setter call.
    ''' </summary>
    Public Property CtrlVerMajor As Byte
        Get
            Return m_intControllerVerMajor
        End Get
        Set(ByVal value As Byte)
            m_intControllerVerMajor = value
            m_structControllerInfo.ControllerVersionMajor = value
            m_structControllerInfo.ControllerType = m_enumControllerType
        End Set
    End Property
    Public Property CtrlVerMinor As Byte
        Get
            Return m_intControllerVerMinor
        End Get
        Set(ByVal value As Byte)
            m_intControllerVerMinor = value
            m_structControllerInfo.ControllerVersionMinor = value
            m_structControllerInfo.ControllerType = m_enumControllerType
        End Set
    End Property
    Public Property CtrlVerRevision As Byte
        Get
            Return m_intControllerVerRevision
        End Get
        Set(ByVal value As Byte)
            m_intControllerVerRevision = value
            m_structControllerInfo.ControllerVersionRevision = value
            m_structControllerInfo.ControllerType = m_enumControllerType
        End Set
    End Property
    Public Property CtrlMemoryVersion As Integer
        Get
            Return m_intControllerMemoryVersion
        End Get
        Set(ByVal value As Integer)
            m_intControllerMemoryVersion = value
            m_structControllerInfo.ControllerMemoryVersion = value
            m_structControllerInfo.ControllerType = m_enumControllerType
        End Set
    End Property
    Public Property ControlNumber() As Byte
        Get
            Return m_intControllerNumber
        End Get
        Set(ByVal value As Byte)
            m_intControllerNumber = value
            m_structControllerInfo.ControllerID = value
            m_structControllerInfo.ControllerType = m_enumControllerType
        End Set
    End Property
    ''' <summary>
    ''' Writes both the enum and its name into the info struct, so ControllerInfo.strControllerType
    ''' always matches the enum text after this setter.
    ''' </summary>
    Public Overridable Property ControlType() As ControllerType
        Get
            Return m_enumControllerType
        End Get
        Set(ByVal value As ControllerType)
            m_enumControllerType = value
            m_structControllerInfo.strControllerType = value.ToString
            m_structControllerInfo.ControllerType = m_enumControllerType
        End Set
    End Property
    Public ReadOnly Property TempUnit() As TempUnits
        Get
            Return _TemperatureUnit
        End Get
    End Property
    Public ReadOnly Property WeightUnit() As WeightUnits
        Get
            Return _WeightUnit
        End Get
    End Property

    Public ReadOnly Property VolumeUnit() As WeightUnits
        Get
            Return _VolumeUnit
        End Get
    End Property

    Public ReadOnly Property PressureUnit() As PressureUnits
        Get
            Return _PressureUnit
        End Get
    End Property
    Public ReadOnly Property CapacityUnit() As CapcityUnits
        Get
            Return _CapcityUnit
        End Get
    End Property

    Public ReadOnly Property LengthUnit() As LengthUnits
        Get
            Return _LengthUnit
        End Get
    End Property
    Public Overridable ReadOnly Property VentMode() As VentMode
        Get
            Return m_enumVentMode
        End Get
    End Property

    Public Overridable ReadOnly Property SmartType() As SmartType
        Get
            Return m_enumBaseSmartType
        End Get
    End Property

    Public Property PasswordRequired() As Boolean
        Get
            Return _PasswordRequired
        End Get
        Set(ByVal value As Boolean)
            _PasswordRequired = value
        End Set
    End Property

    Public Property PasswordLevel() As DalnoMex.PasswordLevel
        Get
            Return password_level
        End Get
        Set(ByVal value As DalnoMex.PasswordLevel)
            password_level = value
        End Set
    End Property

    Public Overridable ReadOnly Property EmptyHouse() As YES_NO
        Get
            Return m_enumEmptyHouse
        End Get
    End Property
    ''' <summary>
    ''' 'Available command get to Command control :Change growth day' command logically
    ''' </summary>
    Public Property GrowthDay() As Short
        Get
            Return m_intGrowthDay
        End Get
        Set(ByVal value As Short)
            m_intGrowthDay = value
        End Set
    End Property
    Public Property ProtocolVersion() As Integer
        Get
            Return _ProtocolVersion
        End Get
        Set(ByVal value As Integer)
            _ProtocolVersion = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the info struct that the version, number, type and room setters keep up to date.
    ''' </summary>
    Public ReadOnly Property ControllerInfo() As ControllerInfo
        Get
            Return m_structControllerInfo
        End Get
    End Property
    Public Overridable ReadOnly Property ExtendedControllerInfo() As ExtandControllerInfo
        Get
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' The backing field is a Byte, so the value must be 0 to 255; a negative or larger value
    ''' raises an OverflowException when it is converted.
    ''' </summary>
    Public Property ColumnIndexInMainScreenGrid() As Integer
        Get
            Return m_intColumnIndexInMainScreenGrid
        End Get
        Set(ByVal value As Integer)
            m_intColumnIndexInMainScreenGrid = value
        End Set
    End Property
   
    Public ReadOnly Property MainScreenData() As DataSet
        Get
            ' DataSet.Copy duplicates both schema and rows, so callers can edit the result without
            ' touching the internal set; each call allocates a new DataSet.
            Return m_dsMainScreenTouchData.Copy
        End Get
    End Property

    Public ReadOnly Property UnUsedMainScreenRows As String()
        Get
            ' May be Nothing; this class never assigns the array.
            Return m_listOfUnUsedMainScreenRows
        End Get
    End Property

    Public ReadOnly Property FastMainScreenData() As DataSet
        Get
            Return m_dsFastMainScreenTouchData.Copy
        End Get
    End Property

    Public ReadOnly Property MDTTable() As DataTable
        Get
            ' Returns Nothing while no layout parser is assigned, so callers must check the result
            ' before using it.
            If m_objControllerLayout Is Nothing Then
                Return Nothing
            Else
                Return m_objControllerLayout.MetaData
            End If
        End Get
    End Property

    Public ReadOnly Property ControllerFamilyType() As ControllerTypeFamily
        Get
            If m_objControllerLayout Is Nothing Then
                ' Returning Nothing from a property of a value type gives that type's default
                ' value.
                Return Nothing
            Else
                Return m_objControllerLayout.ControllerFamilyType
            End If
        End Get
    End Property

    Public Overridable ReadOnly Property CTime() As String
        Get
            ' m_objMainScreen is typed Object, so Time is resolved at run time by late binding; if
            ' the field is Nothing the call throws.
            Return m_objMainScreen.Time
        End Get
    End Property

    Public ReadOnly Property ControllerTime() As DateTime
        Get
            Return m_controllerTime
        End Get
    End Property

    Public Property IsOnMainScreen() As Boolean
        Get
            Return m_boolIsOnMainScreen
        End Get
        Set(ByVal value As Boolean)
            m_boolIsOnMainScreen = value
        End Set
    End Property
    Protected Overridable Property LevelControl() As DalnoMex.LevelControl
        Get
            Return _LevelControl
        End Get
        Set(ByVal value As DalnoMex.LevelControl)
            _LevelControl = value
        End Set
    End Property

    Public ReadOnly Property MenuManager() As clsMenuManager
        Get
            Return Me.m_objMenuManager
        End Get
    End Property
    Public ReadOnly Property LastTableError() As String
        Get
            Return m_strLastTableError
        End Get
    End Property
    Friend ReadOnly Property Menu() As cMenu
        Get
            Return Me.m_objMenu
        End Get
    End Property

    Public Overridable ReadOnly Property HouseBroodingMode As Byte
        Get
            ' Base version always throws, quoting the controller number; only a derived class that
            ' overrides it can be asked for its brooding mode.
            Throw New NotImplementedException("HouseMode not implemented in house #" & m_intControllerNumber)
        End Get
    End Property

    Public ReadOnly Property IsOfflineMode() As Boolean
        Get
            ' Needs m_objTablesPreferencesInitiator to hold a TablesPreferencesInitiator; any
            ' other object type makes CType throw InvalidCastException, and Nothing throws on the
            ' member access. IsSaveToOffline and ZoneInletOpMode follow the same rule.
            Return CType(m_objTablesPreferencesInitiator, SolnoLio.TablesPreferencesInitiator).IsOfflineMode
        End Get
    End Property
    Public ReadOnly Property IsSaveToOffline() As Boolean
        Get
            Return CType(m_objTablesPreferencesInitiator, SolnoLio.TablesPreferencesInitiator).IsSaveToOffline
        End Get
    End Property
    Public Overridable ReadOnly Property ActiveAlarms() As Object
        Get
            Return Nothing
        End Get
    End Property
    Public Overridable ReadOnly Property RelaysTable(ByVal temperature_relayted_relays_only As Boolean) As Object()
        Get
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property GrowingZones() As Byte
        Get
            Return Me.m_intGrowingZone
        End Get
    End Property
    Public Overridable ReadOnly Property NumberOfAnalogInoutCards() As Byte
        Get
            ' Base value is the constant 1 whatever _NumberOfAnalogInputCards holds; an override
            ' can report more.
            Return 1

        End Get
    End Property
    Public Overridable ReadOnly Property RelaysTable() As Object()
        Get
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property ZoneInletOpMode() As ZoneInletOperationMode
        Get
            Return CType(m_objTablesPreferencesInitiator, SolnoLio.TablesPreferencesInitiator).ZoneInletOpMode
        End Get
    End Property
    Public ReadOnly Property ControllerAlarms() As Object
        Get
            Return m_objControllerAlarms

        End Get
    End Property
    Public Property IsWeb() As Boolean
        Get
            Return m_boolIsWeb

        End Get
        Set(ByVal value As Boolean)
            m_boolIsWeb = value
        End Set
    End Property
    Public ReadOnly Property IsTouch() As Boolean
        Get
            ' Derived from IsWeb with no state of its own, so one flag selects web or touch mode.
            Return Not m_boolIsWeb
        End Get
    End Property

    Public Property RoomNumber As Integer
        Get
            ' Kept only inside the info struct, with no separate field.
            Return m_structControllerInfo.RoomNumber
        End Get
        Set(ByVal value As Integer)
            m_structControllerInfo.RoomNumber = value
        End Set
    End Property

    Public ReadOnly Property MainScreenParameterToDeviceGroup(ByVal ParameterKey As MainScreenParametersKeys) As String
        Get
            ' An unknown key returns String.Empty instead of raising KeyNotFoundException, so
            ' callers test for an empty string.
            If Me.m_listMainScreenParameterToDeviceGroup.ContainsKey(ParameterKey) Then
                Return m_listMainScreenParameterToDeviceGroup(ParameterKey)
            Else
                Return String.Empty
            End If
        End Get
    End Property
#End Region
#Region "Abstract Function"

    Public MustOverride Sub CreateMainScreenObject()
    Public MustOverride Function IsMainScreenObjectCreated() As Boolean
    Public MustOverride Function GetDeviceGroupName(ByVal GroupId As Byte) As String
    Public MustOverride Function ReadAndDisplayMainScreenData(ByVal TableObj As SolnoLio.cTable, ByVal SelectedLanguage As Lang) As MainScreenTableReadProcessStates


    Public MustOverride Function ReadAndDisplayFastMainScreenData(ByVal TableObj As SolnoLio.cTable, ByVal SelectedLanguage As Lang) As MainScreenTableReadProcessStates

    Public MustOverride Function TablesAssemblyName() As String


    Public MustOverride Function SetReferenceToRequestedControllerTable(ByVal MenuName As String, ByVal RequestedTableKey As String, ByVal RequestedTableName As String) As ReadWriteTablesStates
   
     
    Public MustOverride Sub InitControlerSpecailMembers()
 
    ''' <summary>
    ''' Empty default; a derived class overrides it to load its device definitions, and the
    ''' signature parameter defaults to an empty string.
    ''' </summary>
    Protected Overridable Sub LoadIODevicesDefinition(Optional ByVal Signature As String = "")

    End Sub

    Public MustOverride Function ValidTOTransmitTableToOtherController(ByVal table As SolnoLio.cTable) As SendToAllOptions

#End Region

    ''' <summary>
    ''' Clearing in place keeps the same list instance, so any other holder of a reference sees it
    ''' emptied rather than keeping stale items.
    ''' </summary>
    Protected Sub ClearTableRelatedObjectsList()
        If _TableRelatedObjectList Is Nothing Then
            _TableRelatedObjectList = New List(Of Object)
        Else
            _TableRelatedObjectList.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Disposes the previous element, builds a new CommandsSet root, lets GetControllerCommandsData
    ''' fill it for the current type and version, then hands it to the preferences initiator through
    ''' a late-bound assignment. The version fields must already be set, normally by
    ''' SetControllerVersion. Any exception, including a Nothing initiator, is logged and the method
    ''' returns False, and the field may then hold a new but incomplete element.
    ''' </summary>
    Public Function LoadControllerCommandsData() As Boolean
        Try
            Utilities.DisposeObject(m_objControllerCommandsData)
            m_objControllerCommandsData = New XElement("CommandsSet")
            ' The Byte version fields are widened to Short for the call; the memory version is
            ' passed as the Integer it already is.
            GetControllerCommandsData(m_objControllerCommandsData, Me.m_enumControllerType, CShort(m_intControllerVerMajor), CShort(m_intControllerVerMinor), CShort(m_intControllerVerRevision), m_intControllerMemoryVersion)
            m_objTablesPreferencesInitiator.ControllerCommandsSet = m_objControllerCommandsData
            Return True
        Catch ex As Exception
            WriteErrorToFile("cController", "LoadControllerCommandsData", 0, 0, ex.ToString(), 0, False)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Return the object that were create as a reference to the menu table object
    ''' </summary>
    Friend Function ExportMenu() As clsMenuItem
        Return m_objMenu.ExportToLanguage()
    End Function
  
    ''' <summary>
    ''' Fills both ByRef outputs from the loaded command set, so LoadControllerCommandsData must
    ''' have succeeded first; before that the lookup receives Nothing.
    ''' </summary>
    Protected Sub GetTableSizeAndVersion(ByVal TableCommandID As Short, ByRef TableVersion As Short, ByRef TableSize As Integer)
        GetCommandData(TableCommandID, TableVersion, TableSize, m_objControllerCommandsData)
    End Sub
#Region "Controller initialization process)"
    ''' <summary>
    ''' Normalises the reported type and version. Memory version starts as -1 and is replaced only
    ''' for the types handled below. For PLATINUM_PRO or RSW2, sub types 1 to 20 switch the type to
    ''' 1100 plus the sub type, so sub type 5 gives type value 1105. A firmware major of 4 or higher
    ''' marks the ARM type, and 4.x with minor below 5 is stored as major 3.
    ''' </summary>
    Public Sub SetControllerVersion(ByVal ControllerMajor As Short, ByVal ControllerMinor As Short, ByVal ControllerReveision As Short, ByVal ControllerMemoryVersion As Integer, ByVal ControllerSubType As Integer)
        ' Set before any branch so controllers that do not take a memory version keep -1.
        CtrlMemoryVersion = -1
        ' This setter runs before the type can change below, so it stamps the old type; the later
        ' setters and assignments restamp the final type.
        CtrlVerMajor = CByte(ControllerMajor)

        If m_enumControllerType = ControllerType.PLATINUM_PRO Or m_enumControllerType = ControllerType.RSW2 Then
            'If we are testing against version 3 of the rswdynamic we check the sub type with the correct ranges
            If (1100 + ControllerSubType > 1100) And (1100 + ControllerSubType < 1121) Then
                m_enumControllerType = CType((1100 + ControllerSubType), ControllerType)
                CtrlMemoryVersion = ControllerMemoryVersion
            End If
            ' Based on the reported major, so a reported 4.3 still marks the ARM type even though
            ' the next line stores major 3.
            m_boolArmControllerType = CType(IIf(ControllerMajor >= 4, True, False), Boolean)
            ' Example: a report of 4.3.2 is kept as 3.3.2, while 4.5.0 stays 4.5.0.
            If ControllerMajor = 4 And ControllerMinor < 5 Then CtrlVerMajor = 3
        ElseIf m_enumControllerType = ControllerType.RSW2_ADS Then
            CtrlMemoryVersion = ControllerMemoryVersion
        ElseIf CInt(m_enumControllerType) > 1100 Then
            CtrlMemoryVersion = ControllerMemoryVersion
        End If

        CtrlVerMinor = CByte(ControllerMinor)
        CtrlVerRevision = CByte(ControllerReveision)
        m_structControllerInfo.ClassName = Me.GetType.Name
        m_structControllerInfo.strControllerType = m_enumControllerType.ToString
        m_structControllerInfo.ControllerType = m_enumControllerType
        ' The memory version line prints the ControllerMemoryVersion parameter, not the stored
        ' value, so the log shows what the device reported even when -1 was kept; Val of the enum
        ' adds its numeric value after the name.
        Dim msg As String = _
        String.Format( _
            "{0}{1}{1}Controller Type: {2}{0}{1}{1}Controller version: {3}{0}{1}{1}Memory Version:{4}", _
            vbCrLf, _
            vbTab, _
            m_enumControllerType.ToString & " (" & Val(m_enumControllerType) & ")", _
            m_intControllerVerMajor & "." & m_intControllerVerMinor & "." & m_intControllerVerRevision, _
            ControllerMemoryVersion)
        WriteLoggerFile("cController", "setControllerVersion", m_intControllerNumber, 0, msg, 0, True)

    End Sub
    ''' <summary>
    ''' Builds a Version table object from the current type and byte order, so SetControllerVersion
    ''' and IsBigEndian should be set first. InitiateTablePreferences runs before InitializeTable so
    ''' the object receives a prepared initiator. Any exception is logged and Nothing is returned,
    ''' so callers must check the result.
    ''' </summary>
    Public Function CreateVersionCommandObjectByControllerType() As Object
        Try
            Dim obj As Object
            obj = New SolnoLio.Version(m_enumControllerType, IsBigEndian)
            InitiateTablePreferences()
            ' Set before InitializeTable, so initialisation takes the table layout from metadata,
            ' not from the controller XML.
            obj.LoadMetadata = False 'Read the information from the metadata instead from the controller xml
            obj.InitializeTable(m_objTablesPreferencesInitiator)
            Return obj

        Catch ex As Exception
            WriteErrorToFile("cController", "CreateVersionCommandObjectByControllerType", 0, 0, ex.ToString(), 0, False)
            Return Nothing
        End Try
    End Function

    Public Overridable Function GetControllerSignature(Optional ByVal SignatureHasChange As Boolean = False) As Boolean
        ' Base version reports success without reading anything; the parameter is ignored here and
        ' is used only by overrides.
        Return True
    End Function
#End Region

End Class
