''' <summary>
''' Underlying type is Integer, unlike the Byte-backed enums in this file.
''' </summary>
Public Enum Analog_Outputs
    NONE = 0
    TRIAC = 1
    VAR_FAN = 2
    VAR_HEATER = 3
    INLET = 4
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    AI_Inlet = INLET
    Fan_Driven_Multi_Step_Temp_Diff = VAR_FAN
    Heat_Temp_Inputs_Driven_Multi_Step = VAR_HEATER
    set_Inlet = INLET
    VAR_FAN_BY_SPEED = VAR_FAN
    VAR_HEAT = VAR_HEATER
    Ventilation = VAR_FAN
End Enum

''' <summary>
''' For 0 to 3 the names follow a two-bit pattern: bit 1 set means the female curve is editable
''' and bit 0 set means the male one is. So 3 edits both and 0 edits neither. Auto = 4 stands
''' outside that pattern.
''' </summary>
Public Enum CurveSelectorBre As Byte
    ViewOnlyFemaleViewOnlyMale = 0
    ViewOnlyFemaleEditNale = 1
    EditFemaleViewOnlyMale = 2
    EditFemaleEditMale = 3
    Auto = 4
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    CURVE = 5
    CURVE_BY_TYPE = 6
    Custom = 7
    DiagramCommon = 8
    DiagramFemale = 9
    DiagramMale = 10
    Female = 11
    MANUAL = 12
    NONE = 13
    RegimeGraph = 14
End Enum

''' <summary>
''' The controller's THI (temperature-humidity index) setting: off, or THI 1000.
''' </summary>
Public Enum THI_Mode As Byte
    NoTHI = 0
    THI1000 = 1
End Enum

Public Enum BroAsBre As Byte
    AsBro = 0
    AsBre = 1
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    AS_BRO = 2
    Bro = 3
    PlatinumBroAsBroNewVer33 = 4
End Enum

''' <summary>
''' Values after NONE are assigned implicitly from 1, so VAR_SPEED_FAN is 11. Inserting or
''' reordering members renumbers every later group.
''' </summary>
Public Enum DevicesGroups As Byte
    NONE = 0
    FLOOR_HEAT
    ROOM_HEAT
    MV_FAN
    ON_OFF_FAN
    CURTAIN_OPEN
    CURTAIN_CLOSE
    LIGHT
    ALARM
    COOL
    TIMER
    VAR_SPEED_FAN
    ' Names that SmartTables's main screen uses: each stands for the Smart's group above that it shows (light, cool,
    ' fans 1-2, fans 3-9, room heat, curtain). DEV_GROUP_SILO (PlatinumPro) is the Platinum's input group Silo, 17.
    Atmospheric_Light = LIGHT
    Cooling_Controls = COOL
    DEV_GROUP_SILO = 17
    Exhausters_2_speeds = MV_FAN
    Exhausters_ON_OFF = ON_OFF_FAN
    Heat_Controls = ROOM_HEAT
    Screen_Curtains_Open_Close = CURTAIN_OPEN
End Enum


''' <summary>
''' Values are implicit and run from NONE = 0 to ENDLIST = 74, matching
''' EnumAlarmSettingTableVer10_Layers name for name. Adding, removing or moving a member here
''' shifts every later number and breaks that match.
''' </summary>
Public Enum EnumAlarmSettingTableVer10
    NONE = 0
    ''' <summary>
    ''' Each HEADER_ member occupies a slot of its own, so it counts in the numbering of the
    ''' entries that follow it.
    ''' </summary>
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
    FEED_OVERFLOW_RELAY 'Dummy parameter just for show the space inside teh table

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

    HIGH_FEED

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

    SHORTAGE_DAY

    HEADER_BIRD_SCALE_ALARM

    SCALES_ALARM_FROM 'Dummy parameter just for show the space inside teh table

    SCALES_ALARM_TO
    HEADER_AUX_ALARMS
    DRY_ALARM_RELAY
    DRY_ALARM_DELAY
    HEADER_CIRCUIT_BREAKER_ALARM
    CIRCUIT_TEMP
    HEADER_CO2_SENSOR_ALARM
    CO2_SENSOR_ALARM
    HEADER_HUMIDITY_SENSOR_ALARM
    HUM_SENSOR_IS_ENABLE_ALARM
    HUM_SENSOR_ALARM
    HEADER_WOD_ALARM

    WOD_ALARM_LIMIT

    WOD_ALARM_SHUTDOWN
    HEADER_EGG_COUNTER_ALARM
    COUNTER_START
    COUNTER_END
    COUNTER_MIN_EGGS
    COUNTER_DELAY
    HEADER_AMONIA_SENSOR_ALARM
    AMMONIA_SENSOR_HIGH
    HEADER_SECONDARY_ALARMS

    ENABLE_SECONDARY_ALARM
    HEADER_POTENTIOMETER_ALARM

    POTENTIOMETER_ALARM_ALLOW_FROM_TIME 'Dummy parameter just for show the space inside teh table

    POTENTIOMETER_ALARM_ALLOW_TO_TIME

    HEADER_LOW_LIGHT_INTENSITY_ALARM

    LOW_LIGHT_ALARM
    ''' <summary>
    ''' Its value, 74, equals the number of members declared before it, NONE included.
    ''' </summary>
    ENDLIST

    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    AirfilterPressDiff = 75
    AlarmRelay3State = 76
    BatteryExistenceHeater = 77
    BatteryExistenceLighter = 78
    cmbPreasureloadunload = 79
    cmdPreasureoilalarm = 80
    CommunicationPortUsage = 81
    DI6role = 82
    DI7role = 83
    EndGreenFeedDay = 84
    EndMinimalVentilationDay = 85
    GasType = 86
    IncorrectLidOpenPressure = 87
    IncubationAlarmFlag = 88
    InletFilterWeight = 89
    losTempForDefPurge = 90
    NominalMv = 91
    NominalTv = 92
    StartGreenFeedDay = 93
    StartHeatDay = 94
    StartMinimalVentilationDay = 95
    T2HighAlarm1Enable = 96
    T2HighAlarm2Enable = 97
    T2LowAlarm1Enable = 98
    T2LowAlarm2Enable = 99
    T3HighAlarm1Enable = 100
    T3HighAlarm2Enable = 101
    T3LowAlarm1Enable = 102
    T3LowAlarm2Enable = 103
    T4HighAlarm1Enable = 104
    T4HighAlarm2Enable = 105
    T4LowAlarm1Enable = 106
    T4LowAlarm2Enable = 107
    ThermoCurve = 108
    WindScrubberPressDiff = 109
End Enum
''' <summary>
''' Spells out explicitly the same numbers that EnumAlarmSettingTableVer10 gets implicitly. A
''' change to either enum needs the same change in the other.
''' </summary>
Public Enum EnumAlarmSettingTableVer10_Layers
    NONE = 0
    GLOBAL_DELAY = 1
    ALARM_REMINDER = 2
    HEADEAR_SENSOR_ALARM = 3
    SENS_LOW_TEMP_LIMIT = 4
    SENS_HIGH_TEMP_LIMIT = 5
    SENS_LOW_ALARM_DIFF = 6
    SENS_HIGH_ALARM_DIFF = 7
    HEADER_ALARM = 8
    ALARM_TEST_BEGIN = 9
    ALARM_TEST_DAY = 10
    ALARM_TEST_SEC = 11
    HEADER_AUGER_OVERTIME_ALARM = 12
    FEED_OVERFLOW_DELAY_MIN = 13
    FEED_OVERFLOW_RELAY = 14
    HEADER_FEEDER_OVERTIME_ALARM = 15
    FEEDER_OVERTIME_DELAY = 16
    FEEDER_OF_DURING_OVERTIME = 17
    HEADER_AUGER_EMPTY_ALARM = 18
    AUGER_EMPTY_COND_DETECTION_DELAY = 19
    AUGER_EMPTY_ALARM_THRESHOLD = 20
    HEADER_FEED_ALARMS = 21
    LOW_FEED_BEGIN = 22
    LOW_FEED_END = 23
    LOW_FEED = 24
    HIGH_FEED = 25
    HEADER_WATER_OVERFLOW_ALARM = 26
    OVERFLOW_LIGHT = 27
    FIRST_DAY_CURVE = 28
    OVERFLOW_AT_FIRST = 29
    LAST_DAY_CURVE = 30
    OVERFLOW_AT_LAST = 31
    OVERFLOW_AT_NIGHT = 32
    OVERFLOW_DELAY = 33
    OVERFLOW_EX_DELAY = 34
    FOGGER_OVERFLOW = 35
    HEADER_WATER_SHORTAGE_ALARM = 36
    SHORTAGE_BEGIN = 37
    SHORTAGE_END = 38
    SHORTAGE_LIGHT_OFF = 39
    SHORTAGE = 40
    SHORTAGE_PERIOD = 41
    SHORTAGE_DELAY = 42
    SHORTAGE_DAY = 43
    HEADER_BIRD_SCALE_ALARM = 44
    SCALES_ALARM_FROM = 45
    SCALES_ALARM_TO = 46
    HEADER_AUX_ALARMS = 47
    DRY_ALARM_RELAY = 48
    DRY_ALARM_DELAY = 49
    HEADER_CIRCUIT_BREAKER_ALARM = 50
    CIRCUIT_TEMP = 51
    HEADER_CO2_SENSOR_ALARM = 52
    CO2_SENSOR_ALARM = 53
    HEADER_HUMIDITY_SENSOR_ALARM = 54
    HUM_SENSOR_IS_ENABLE_ALARM = 55
    HUM_SENSOR_ALARM = 56
    HEADER_WOD_ALARM = 57
    WOD_ALARM_LIMIT = 58
    WOD_ALARM_SHUTDOWN = 59
    HEADER_EGG_COUNTER_ALARM = 60
    COUNTER_START = 61
    COUNTER_END = 62
    COUNTER_MIN_EGGS = 63
    COUNTER_DELAY = 64
    HEADER_AMONIA_SENSOR_ALARM = 65
    AMMONIA_SENSOR_HIGH = 66
    HEADER_SECONDARY_ALARMS = 67
    ENABLE_SECONDARY_ALARM = 68
    HEADER_POTENTIOMETER_ALARM = 69
    POTENTIOMETER_ALARM_ALLOW_FROM_TIME = 70
    POTENTIOMETER_ALARM_ALLOW_TO_TIME = 71
    HEADER_LOW_LIGHT_INTENSITY_ALARM = 72
    LOW_LIGHT_ALARM = 73
    ENDLIST = 74

    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    A1 = 75
    A2 = 76
    CONE_CORRECTION_FACTOR = 77
    CONE_DETECTOR = 78
    CONE_JAM = 79
    ENABLE_DISABLE_POSTPONE_CONVERT_BUCKET_ELEVATOR_TO_LOW_SPEED = 80
    EXIT_STATION_1_HZ = 81
    EXIT_STATION_2_HZ = 82
    FEED_BACK_MODE = 83
    HEIGHT_FROM_CELLAR = 84
    HIGH_ALARM = 85
    HPS_FUNC = 86
    KG_CONE = 87
    LOAD_CELL_COMMUNICATION_ALARM_DELAY = 88
    LOAD_CELL_CONNECTION_FAILURE_DELAY = 89
    LOW_ALARM = 90
    LPS_FUNC = 91
    MODE = 92
    PSI_2000 = 2000
    PSI_2001 = 2001
    SMART_CONVEYOR_BELT = 95
    TIME_2005 = 2005
    TIME_2403 = 2403
    TRANSFER_SPEED = 98
    TRANSFER_SPEED_BIS = 99
    VERIFY_TOP_HOPPER = 100
    WEIGHT_700 = 700
    WEIGHT_800 = 800
    WEIGHT_FILTER = 103
End Enum

' Types that callers in other parts name in this namespace and that no file defines.

''' <summary>
''' Column names of the parameter tables that the engine builds (used through ToString).
''' </summary>
Public Enum ColName
    ParameterRoomNumber
    ParameterKeyName
    ParameterDisplayName
    ParameterValue
    ParameterData
    ParameterCategory
    ParameterPosition
    ParameterTitle
    ParameterUnitType
    UnitOfMeasurement
    Icon
    IsDeviceActive
End Enum

''' <summary>
''' AC2000 controller kinds that the AC2000 tables test for.
''' </summary>
Public Enum enumControllerType
    BroodController
    DosingController
End Enum

''' <summary>
''' Platinum models that the Platinum tables compare with their ControllerType. No source gives
''' their codes, so they sit apart from every ControllerType value.
''' </summary>
Public Enum PlatinumType
    Platinum2000 = 7000
    PlatinumE
    PlatinumV4
    Compact_Fans
    Compact_Windows
    Compact_Nested_Loop
    Evolution_Fans
    Evolution_Windows
    Evolution_Nested_Loop
    Premium_Windows
    Supreme_Nested_Loop
    Dynamic_Tunnel
    Tropical
    EnviPro
    Layers_400Digital
    Layers_400Mini
End Enum

''' <summary>
''' MCL models that the Platinum tables compare with their ControllerType; codes apart as above.
''' </summary>
Public Enum MCL_TYPE
    MCL_8000i = 7100
    MCL_CONCEPT
    MCL_RES
    MCL_BREEDERS
    MCL_BREEDERS_200
    MCL_CF_BRE
    MCL_CF_BRE_200
End Enum

''' <summary>
''' Log levels that callers pass as the control number of Utilities.WriteLoggerFile; XTRA is 0, so
''' such lines carry no house field.
''' </summary>
Public Class LoggingEditor
    Public Enum LogLevel As Byte
        XTRA
    End Enum
End Class
