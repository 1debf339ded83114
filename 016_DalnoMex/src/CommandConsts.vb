Imports System.Runtime.InteropServices

#Region "Dashboard"
''' <summary>
''' Values are positional: storage fields run 0 to 32 and calculated fields start at 33, so
''' adding a storage field renumbers every calculated one. Mortality_InitiateBirds is 33 here
''' but 0 in DashboardGlobalFields, so map between the two enums by name.
''' </summary>
Public Enum DashboardHouseFields
    'DB Table name Value

#Region "Storage"
    CO2_Current
    CO2_Target
    CO2_HighAlarm

    Humidity_Current
    Humidity_Target
    Humidity_HighAlarm

    Temperature_Current
    Temperature_Target
    Temperature_LowAlarm
    Temperature_HighAlarm

    Water_Daily

    Feed_Daily

    Bird_Weight_Avg

    Heaters_Total

    Vent_CurrentLevel
    Vent_IsTunnelMode

    Silo_Current_1
    Silo_LowAlarm_1
    Silo_Max_1

    Silo_Current_2
    Silo_LowAlarm_2
    Silo_Max_2

    Silo_Current_3
    Silo_LowAlarm_3
    Silo_Max_3

    Silo_Current_4
    Silo_LowAlarm_4
    Silo_Max_4

    FCR_Current

    Pressure_Current
    Pressure_Target
    Pressure_LowAlarm
    Pressure_HighAlarm

#End Region


#Region "Calculated Fileds"
    Mortality_InitiateBirds
    Mortality_Total
    Mortality_SitePercentage


    Livablity_Percents
    Growth_Day

    Silo_Current_Total

    Vent_Level_CFM
    Vent_Level_Percents
    Vent_Cycle


#End Region
End Enum

Public Enum DashboardGlobalFields
    Mortality_InitiateBirds
    Mortality_Total
    Mortality_MortalityPercentage
End Enum

Public Enum DashboardAlarmFields
    Alarm_House
    Alarm_Room
    Alarm_Day
    Alarm_Time
    Alarm_Message
    Alarm_IsActive
End Enum

Public Enum DashboardUnitTypesFields
    TableName
    FieldKey
    FieldUnityType
End Enum

#End Region

Public Enum ConfigurationType
    Hardware
    Program
    IOMap
End Enum


Public Structure ControllerFanAirCapacityData
    Dim DeviceID As Integer
    Dim AirCapacity As Single
End Structure

Public Enum ControllerMainScreenUnits
    LengthUnit
    PressureUnit
    TemperatureUnit
    WeightUnit
    CapacityUnit
    VolumeUnit
End Enum


''' <summary>
''' Order differs from ControllerType: PIGS is 2 here but AC2000_PIG is 1 there, so a cast
''' between them gives the wrong kind.
''' </summary>
Public Enum AC2000Type As Byte
    BROILER
    BREEDER
    PIGS
End Enum


Public Enum ControllerLoadingState
    IDLE
    LOADING
    DONE_OK
    DONE_ERROR
End Enum

''' <summary>
''' DS_UNKNOWN is 0 and is therefore the value of an unassigned status.
''' </summary>
Public Enum ControllerConnectionStatus
    DS_UNKNOWN
    DS_SET_DISCONNECTED
    DS_DISCONNECTED
    DS_CONNECTED
    DS_SET_CONNECTED
End Enum

Public Enum ControllerInfoCheckLevel
    CheckAll
    CheckTypeOnly
    CheckIDOnly
    CheckMajorOnly
    CheckMajorAndMinor
    CheckMajorAndID
    CheckMajorAndMinorAndID
    CheckProcessTypeDiffOnly
End Enum


''' <summary>
''' Values 0 to 6 are positions, not ControllerType codes; PLATINUM_PRO is 2 here and 20 there.
''' </summary>
Public Enum CONTROLLERS_MAIN_SCREEN_TYPES
    AC2000
    PLATINUM_2_23
    PLATINUM_PRO
    PLATINUM_2_82
    PLATINUM_PIGS
    SMART
    RFS6
End Enum

''' <summary>
''' RESET takes 1, so _ON is 2.
''' </summary>
Public Enum Alarm_Status As Byte
    [OFF] = 0
    [RESET]
    [_ON]
End Enum


''' <summary>
''' Starts at 1, so a zero value of this type matches no member.
''' </summary>
Public Enum COLLECT_RESULOTION As Byte
    One_Minute = 1
    Five_Minutes
    Ten_Minutes
    Fifteen_Minutes
    Thirty_Minutes
    One_Hour
    Two_Hours
    Four_Hours
    Eight_Hours
    Ten_Hours
    Twelve_Hours
    OnceADay
End Enum

Public Enum DataToCollect
    MainScreen
    SiloEvents
End Enum

Public Enum COLLECT_RESULOTION_TIME_FORMAT
    InMiliSecoconds
    InSecoconds
    InHour
    InTime
End Enum

Public Enum CollectStatus
    Collect_Complete_OK
    Collect_Aborted_By_User
    Collect_Complete_With_Error
    Collect_Faild_General
    Collect_Failed_Network
End Enum


''' <summary>
''' Starts at 0 and has a different step list from COLLECT_RESULOTION: 2 is Ten_Minutes here but
''' Five_Minutes there. Four_Hours (8), Twelve_Hours (11) and OnceADay (12) happen to agree.
''' Convert between the two by name.
''' </summary>
Public Enum CONTROLLER_HISTORY_RESULOTION As Byte
    One_Minute
    Five_Minutes
    Ten_Minutes
    Fifteen_Minutes
    Thirty_Minutes
    One_Hour
    Two_Hours
    Three_Hours
    Four_Hours
    Six_Hours
    Eight_Hours
    Twelve_Hours
    OnceADay
End Enum

''' <summary>
''' NONE is 0, so an unset event ID reads as NONE.
''' </summary>
Public Enum CountdownEventsID
    [NONE]
    AutoCollectStart
    AutoCollectTurnOffFinishedMessage
    ApplicationShutdown
    ShowAlarms
    ShowReminder
    LoadMainScreen
    UpdateMainScreenAlarm
    UpdateStatusBar
    UpdateCOMStatus
    EnterLostConnectionToSiteMode
    HouseLost
    LeaveLostConnectionToSiteMode

    ' PC version only
    MainScreenBlinker
    CollectSiloEvents
End Enum

''' <summary>
''' ALL takes 0, so F_BIN1 to F_BIN4 equal their bin numbers 1 to 4.
''' </summary>
Public Enum ActiveFeedBin As Byte
    ALL = 0
    F_BIN1
    F_BIN2
    F_BIN3
    F_BIN4
End Enum

Public Enum AlarmState As Short
    OFF
    LangKey_Active
    HistoryEventsEvent_Reset
    WAITING
    IMMIDIATE
    MSG_ONLY
End Enum

Public Enum BirdType As Byte
    F
    M
End Enum

''' <summary>
''' Implicit values match the numbers in each comment; END_OF_CARDS (11) is one past RLED_CARD.
''' </summary>
Public Enum CARD_KIND As Byte
    NONE_CARD   '(0)           'no card (or not connected)
    ANALOG_IN_CARD  '(1)    '             '16 inputs card
    DIGITAL_IN_CARD '(2)        '            '16 inputs card
    ANALOG_OUT_CARD '(3)       '             '4 LSB in HB
    SCALE_CARD '(4)             '2 scales
    PRESSURE_CARD   '(5)      '               '4 analog out. card - first is second pressure
    ALARM_CARD '(6)            '6 aux+volt+freq+2 devices relay+ try
    RELAY_CARD '(7)            '32 relays
    VIRTUAL_CARD '(8)          '5 bits group
    RDT5_CARD  '(9)                  ' 16 on/off 32 analog inputs 0.1C + 16 outputs analog(0-10v)
    RLED_CARD  '(10)  ' 16 relays hereditary + 60 Leds + 5 Digital inputs + 3 Analog Inputs
    END_OF_CARDS '(11)
End Enum


Public Enum CapcityUnits As Byte
    M3H
    CFM
End Enum

Public Enum EXIST_STATUS As Byte
    NOT_EXIST
    EXIST
End Enum


#Region "Errors related"
Public Enum ERROR_TBL_COLUMNS As Byte
    ErrCode
    ErrDateTime
    ErrDescription
    ErrDescriptionLang
    ErrMessage
    ErrMessageLang
End Enum

#End Region

Public Enum OperationTypes_ControllerDataBaseQuaries
    Add
    Remove
    Insert
    CreateDbSnapshot
    RestoreDbFromSnapShot
End Enum


Public Enum Column_Special_Presentation
    DateColumn
    TextColumn
End Enum

Public Enum Attributes_COLUMNS As Byte
    AttributeName
    AttributeValue
End Enum


Public Enum AnalogSensorsFunction
    None
    Inside
    Outside
End Enum

Public Enum Date_Part
    Time_Only
    Time_Without_Seconds
    Date_only
    Day_Only
    Day_Time
    Day_Time_Without_Seconds
    Year
    Year_Month
    Month
    Day
    All
End Enum

Public Enum DataLoadingType
    Files ' Ver[0] only
    XMLAndFiles
End Enum

''' <summary>
''' None is -1, so Controller_Ver_Mismatch is 0 and the default value of this type is a real
''' message, not None.
''' </summary>
Public Enum DOWNLOAD_UPLOAD_SETTING_MESSAGES As Integer
    None = -1
    Controller_Ver_Mismatch
    Table_Ver_Mismatch
    TempDefinition_Table
    Failed_To_Read_Table_Settings
    Failed_To_Transmit_Table_Settings
    Uplaod_Failed
    Load_Controller_Setting
    File_Not_Found
    Create_Target_Tables_List
    Controller_Type_Mismatch
    General_Error
    Table_Not_Found
    Create_SettingFile
    Add_Data_To_SettingFile
    Failed_To_Copy_Table_Data
    Failed_To_Read_Table_Data
    Downloading
    Uploading
    Finish_Download
    Finish_Upload
    DownloadDataFromTable
    DownloadAbortByUser
    UploadAbortByUser
    ReadHouseSettingFromFile
    ReadTableDataFromSettingsFile
    Uplaod_Table
End Enum


''' <summary>
''' Alarm setting rows are numbered by position, so the same name differs per version.
''' SHORTAGE_DELAY is 37 here, 38 in Ver3, and 41 in Ver4 and Ver5. ENDLIST is 53 here.
''' </summary>
Public Enum EnumAlarmSetting
    NONE
    GLOBAL_DELAY
    ALARM_REMINDER
    HEADEAR_SENSOR_ALARM
    SENS_LOW_TEMP_LIMIT
    SENS_HIGH_TEMP_LIMIT
    SENS_LOW_ALARM_DIFF
    SENS_HIGH_ALARM_DIFF
    HEADER_ALARM
    ALARM_TEST_BEGIN
    ALARM_TEST_DAY
    ALARM_TEST_SEC
    HEADER_AUGER_OVERTIME_ALARM
    FEED_OVERFLOW_DELAY_MIN
    FEED_OVERFLOW_RELAY
    HEADER_AUGER_EMPTY_ALARM
    AUGER_EMPTY_COND_DETECTION_DELAY
    AUGER_EMPTY_ALARM_THRESHOLD
    HEADER_FEED_ALARMS
    LOW_FEED_BEGIN
    LOW_FEED_END
    LOW_FEED
    HEADER_WATER_OVERFLOW_ALARM
    OVERFLOW_LIGHT
    FIRST_DAY_CURVE
    OVERFLOW_AT_FIRST
    LAST_DAY_CURVE
    OVERFLOW_AT_LAST
    OVERFLOW_AT_NIGHT
    OVERFLOW_DELAY
    OVERFLOW_EX_DELAY
    FOGGER_OVERFLOW
    HEADER_WATER_SHORTAGE_ALARM
    SHORTAGE_BEGIN
    SHORTAGE_END
    SHORTAGE_LIGHT_OFF
    SHORTAGE
    SHORTAGE_DELAY
    HEADER_BIRD_SCALE_ALARM
    SCALES_ALARM_FROM
    SCALES_ALARM_TO
    HEADER_AUX_ALARMS   'DRY, FAN, BELT
    DRY_ALARM_RELAY
    DRY_ALARM_DELAY
    HEADER_CIRCUIT_BREAKER_ALARM
    CIRCUIT_TEMP
    HEADER_CO2_SENSOR_ALARM
    CO2_SENSOR_ALARM
    HEADER_HUMIDITY_SENSOR_ALARM
    HUM_SENSOR_ALARM
    HEADER_WOD_ALARM
    WOD_ALARM_LIMIT
    WOD_ALARM_SHUTDOWN
    ENDLIST
End Enum


''' <summary>
''' Adds SHORTAGE_PERIOD before SHORTAGE_DELAY, which shifts every later entry up by one;
''' ENDLIST is 54.
''' </summary>
Public Enum EnumAlarmSettingTableVer3
    NONE
    GLOBAL_DELAY
    ALARM_REMINDER
    HEADEAR_SENSOR_ALARM
    SENS_LOW_TEMP_LIMIT
    SENS_HIGH_TEMP_LIMIT
    SENS_LOW_ALARM_DIFF
    SENS_HIGH_ALARM_DIFF
    HEADER_ALARM
    ALARM_TEST_BEGIN
    ALARM_TEST_DAY
    ALARM_TEST_SEC
    HEADER_AUGER_OVERTIME_ALARM
    FEED_OVERFLOW_DELAY_MIN
    FEED_OVERFLOW_RELAY
    HEADER_AUGER_EMPTY_ALARM
    AUGER_EMPTY_COND_DETECTION_DELAY
    AUGER_EMPTY_ALARM_THRESHOLD
    HEADER_FEED_ALARMS
    LOW_FEED_BEGIN
    LOW_FEED_END
    LOW_FEED
    HEADER_WATER_OVERFLOW_ALARM
    OVERFLOW_LIGHT
    FIRST_DAY_CURVE
    OVERFLOW_AT_FIRST
    LAST_DAY_CURVE
    OVERFLOW_AT_LAST
    OVERFLOW_AT_NIGHT
    OVERFLOW_DELAY
    OVERFLOW_EX_DELAY
    FOGGER_OVERFLOW
    HEADER_WATER_SHORTAGE_ALARM
    SHORTAGE_BEGIN
    SHORTAGE_END
    SHORTAGE_LIGHT_OFF
    SHORTAGE
    SHORTAGE_PERIOD
    SHORTAGE_DELAY
    HEADER_BIRD_SCALE_ALARM
    SCALES_ALARM_FROM
    SCALES_ALARM_TO
    HEADER_AUX_ALARMS   'DRY, FAN, BELT
    DRY_ALARM_RELAY
    DRY_ALARM_DELAY
    HEADER_CIRCUIT_BREAKER_ALARM
    CIRCUIT_TEMP
    HEADER_CO2_SENSOR_ALARM
    CO2_SENSOR_ALARM
    HEADER_HUMIDITY_SENSOR_ALARM
    HUM_SENSOR_ALARM
    HEADER_WOD_ALARM
    WOD_ALARM_LIMIT
    WOD_ALARM_SHUTDOWN
    ENDLIST
End Enum
''' <summary>
''' Adds three feeder overtime entries after FEED_OVERFLOW_RELAY, which shifts every later entry
''' up by three from Ver3; ENDLIST is 57.
''' </summary>
Public Enum EnumAlarmSettingTableVer4
    NONE
    GLOBAL_DELAY
    ALARM_REMINDER
    HEADEAR_SENSOR_ALARM
    SENS_LOW_TEMP_LIMIT
    SENS_HIGH_TEMP_LIMIT
    SENS_LOW_ALARM_DIFF
    SENS_HIGH_ALARM_DIFF
    HEADER_ALARM
    ALARM_TEST_BEGIN
    ALARM_TEST_DAY
    ALARM_TEST_SEC
    HEADER_AUGER_OVERTIME_ALARM
    FEED_OVERFLOW_DELAY_MIN
    FEED_OVERFLOW_RELAY
    HEADER_FEEDER_OVERTIME_ALARM
    FEEDER_OVERTIME_DELAY
    FEEDER_OF_DURING_OVERTIME
    HEADER_AUGER_EMPTY_ALARM
    AUGER_EMPTY_COND_DETECTION_DELAY
    AUGER_EMPTY_ALARM_THRESHOLD
    HEADER_FEED_ALARMS
    LOW_FEED_BEGIN
    LOW_FEED_END
    LOW_FEED
    HEADER_WATER_OVERFLOW_ALARM
    OVERFLOW_LIGHT
    FIRST_DAY_CURVE
    OVERFLOW_AT_FIRST
    LAST_DAY_CURVE
    OVERFLOW_AT_LAST
    OVERFLOW_AT_NIGHT
    OVERFLOW_DELAY
    OVERFLOW_EX_DELAY
    FOGGER_OVERFLOW
    HEADER_WATER_SHORTAGE_ALARM
    SHORTAGE_BEGIN
    SHORTAGE_END
    SHORTAGE_LIGHT_OFF
    SHORTAGE
    SHORTAGE_PERIOD
    SHORTAGE_DELAY
    HEADER_BIRD_SCALE_ALARM
    SCALES_ALARM_FROM
    SCALES_ALARM_TO
    HEADER_AUX_ALARMS   'DRY, FAN, BELT
    DRY_ALARM_RELAY
    DRY_ALARM_DELAY
    HEADER_CIRCUIT_BREAKER_ALARM
    CIRCUIT_TEMP
    HEADER_CO2_SENSOR_ALARM
    CO2_SENSOR_ALARM
    HEADER_HUMIDITY_SENSOR_ALARM
    HUM_SENSOR_ALARM
    HEADER_WOD_ALARM
    WOD_ALARM_LIMIT
    WOD_ALARM_SHUTDOWN
    ENDLIST
End Enum

Public Enum EnumAlarmSettingTableVer5
    NONE
    GLOBAL_DELAY
    ALARM_REMINDER
    HEADEAR_SENSOR_ALARM
    SENS_LOW_TEMP_LIMIT
    SENS_HIGH_TEMP_LIMIT
    SENS_LOW_ALARM_DIFF
    SENS_HIGH_ALARM_DIFF
    HEADER_ALARM
    ALARM_TEST_BEGIN
    ALARM_TEST_DAY
    ALARM_TEST_SEC
    HEADER_AUGER_OVERTIME_ALARM
    FEED_OVERFLOW_DELAY_MIN
    FEED_OVERFLOW_RELAY
    HEADER_FEEDER_OVERTIME_ALARM
    FEEDER_OVERTIME_DELAY
    FEEDER_OF_DURING_OVERTIME
    HEADER_AUGER_EMPTY_ALARM
    AUGER_EMPTY_COND_DETECTION_DELAY
    AUGER_EMPTY_ALARM_THRESHOLD
    HEADER_FEED_ALARMS
    LOW_FEED_BEGIN
    LOW_FEED_END
    LOW_FEED
    HEADER_WATER_OVERFLOW_ALARM
    OVERFLOW_LIGHT
    FIRST_DAY_CURVE
    OVERFLOW_AT_FIRST
    LAST_DAY_CURVE
    OVERFLOW_AT_LAST
    OVERFLOW_AT_NIGHT
    OVERFLOW_DELAY
    OVERFLOW_EX_DELAY
    FOGGER_OVERFLOW
    HEADER_WATER_SHORTAGE_ALARM
    SHORTAGE_BEGIN
    SHORTAGE_END
    SHORTAGE_LIGHT_OFF
    SHORTAGE
    SHORTAGE_PERIOD
    SHORTAGE_DELAY
    HEADER_BIRD_SCALE_ALARM
    SCALES_ALARM_FROM
    SCALES_ALARM_TO
    HEADER_AUX_ALARMS   'DRY, FAN, BELT
    DRY_ALARM_RELAY
    DRY_ALARM_DELAY
    HEADER_CIRCUIT_BREAKER_ALARM
    CIRCUIT_TEMP
    HEADER_CO2_SENSOR_ALARM
    CO2_SENSOR_ALARM
    HEADER_HUMIDITY_SENSOR_ALARM
    HUM_SENSOR_ALARM
    HEADER_WOD_ALARM
    WOD_ALARM_LIMIT
    WOD_ALARM_SHUTDOWN
    ''' <summary>
    ''' Values 57 to 61 are skipped; the entries above keep their Ver4 numbers.
    ''' </summary>
    HEADER_AMONIA_SENSOR_ALARM = 62
    AMMONIA_SENSOR_HIGH = 63
    ENDLIST = 64
End Enum


''' <summary>
''' No member is 0 or 1, so the default value of this type is unnamed.
''' </summary>
Public Enum CurvePoint As Byte
    CURVEPOINT_2 = 2 ' Orginal was CURVE_POINT_17 = OnePoint 
    CURVEPOINT_3 = 3
End Enum

Public Enum CurveSelector As Byte
    BROILER     '      'BROILER
    TURKEY       '     'TURKEY curve
    BREEDER        '   'BREEDER curve
End Enum

''' <summary>
''' Same numbers as ControllersValidationStates.
''' </summary>
Public Enum DatabaseValidationStates
    DB_VALIDATE_DONE = 0
    DB_VALIDATE_SUCCEEDED = 1
    DB_VALIDATE_FAILED = 2
    DB_VALIDATE_START = 3
    DB_VALIDATING = 4
    DB_IDLE = 5       'When app start load the last loaded file if one existed
End Enum

Public Enum ActionToPerformInUpperLevel
    None
    ShowCalender
    UpdateGrid
End Enum

Public Enum DataGridViewEvents
    CellClick
    CellEnter
    CellEndEdit
End Enum

Public Enum BelowMinOrOverMax
    InRange
    BelowMin
    OverMax
End Enum
Public Enum DataDirection
    DATA_TO_CONTROLLER
    DATA_TO_PC
End Enum

Public Structure CommunicationBlockAttribute
    Dim BlockNumber As Integer
    Dim BlockSize As Integer
    Dim BlockOffset As Integer
End Structure

''' <summary>
''' Four bytes overlaid by v. DeviceNumber is 16 bits at an odd offset, spanning bytes 1 and 2.
''' On a little-endian machine v = GroupID + DeviceNumber*256 + IOType*16777216, so GroupID 2,
''' device 5 and AnalogInput (4) give 67110146.
''' </summary>
<StructLayout(LayoutKind.Explicit)> _
Public Structure DeviceID
    <FieldOffset(0)> Public GroupID As Byte
    <FieldOffset(1)> Public DeviceNumber As Short
    <FieldOffset(3)> Public IOType As DeviceIOType
    <FieldOffset(0)> Public v As Integer
End Structure

Public Structure DeviceGroupDefinition
    Dim GroupID As Short
    Dim MaxDevicesForGroup As Short
    Dim DeviceTypeForOutputIs As OutputDeviceTypeIs
    Dim DeviceTypeForInputIs As InputDeviceTypeIs
End Structure

Public Structure ConnectedSensors
    Dim SensorID As DeviceID
    Dim AbsChannel As Short
    Dim CardSlotNumber As Short
    Dim CardNumber As Short
    Dim BoxNumber As Short
End Structure

Public Structure EmergencyDevicesData
    Dim SlotNumber As Short
    Dim Channel As Short
    Dim GroupNameForDisplay As String
    Dim GroupKeyName As String
    Dim DeviceNumber As Short
End Structure

Public Structure DeviceProtocolPreferences
    ''' <summary>
    ''' Protocol version and sub version. The value is as follow: [main version(3 higher bytes)][sub main version(2 lower bytes)]
    ''' </summary>
    ''' <remarks></remarks>
    Dim ProtocolVersion As Integer
    Dim IsBigEndian As Boolean
    Dim DeviceType As Integer
    Dim DeviceSubType As Integer
End Structure
