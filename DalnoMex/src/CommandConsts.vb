' Declares the enumerations and small value structures the program shares for dashboard columns,
' controller and collection states, card kinds, alarm-setting indexes and data direction. Most
' enums number their core members from zero in declaration order, so moving or inserting a member
' changes every later value. Each alias either repeats a core member or takes an explicit number
' above every core member of its enum. Where names share a value, Enum.ToString may return any of
' them and Select Case can't tell them apart. DeviceID overlays its byte-sized fields on one
' Integer, v, through explicit layout.
Imports System.Runtime.InteropServices

#Region "Dashboard"
''' <summary>
''' Core members count up from 0 in declaration order, and the #Region lines don't affect the count.
''' Vent_Cycle, the last core member, gets 41, which is why the aliases begin at 42. Adding a core
''' member anywhere above the aliases makes Vent_Cycle 42, the value ActualPressureDeltaSet already
''' holds, so the alias numbers have to move with it.
''' </summary>
Public Enum DashboardHouseFields
    'DB Table name Value

#Region "Storage"
    ''' <summary>
    ''' CO2 takes 0–2, humidity 3–5, temperature 6–9 (it has both a low and a high alarm), then
    ''' water 10, feed 11, bird weight 12, heaters 13 and ventilation 14–15.
    ''' </summary>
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

    ''' <summary>
    ''' Each silo is three consecutive members (current, low alarm, max), so Silo_Current_n is 16 +
    ''' 3 × (n − 1). Silo 1 gives 16, silo 3 gives 22 and silo 4 gives 25, with that silo's low
    ''' alarm and max at +1 and +2.
    ''' </summary>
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
    ''' <summary>
    ''' The calculated members carry on the same count after FCR_Current (28) and the pressure block
    ''' (29–32). Mortality_InitiateBirds is 33 and Vent_Cycle is 41.
    ''' </summary>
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
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    ActualPressureDeltaSet = 42
    ActualTemperatureSet_1 = 43
    ActualTemperatureSet_2 = 44
    ActualTemperatureSet_3 = 45
    ActualTemperatureSet_4 = 46
    Age_In_Days = 47
    Age_In_Weeks = 48
    AH_External_Temperature = 49
    Alarm_Heater = 50
    Alarms_Silo1FeedAlarm = 51
    Alarms_Silo2FeedAlarm = 52
    Alarms_Silo3FeedAlarm = 53
    Alarms_Silo4FeedAlarm = 54
    AMMONIA = 55
    AMMONIA_2 = 56
    AverageTemperature = 57
    Avg_In_Temp_sensor1 = 58
    Avg_In_Temp_sensor2 = 59
    Avg_In_Temp_sensor3 = 60
    Avg_In_Temp_sensor4 = 61
    Avg_In_Temp_sensor5 = 62
    BirdInventory = 63
    BirdLivability = 64
    Birds_In = 65
    Birds_Inventory = 66
    BirdsCount = 67
    BirdsLivability = 68
    BirdsPlaced = 69
    BirdsWeight = 70
    BirdWeight = 71
    BlowerSpeed = 72
    BroilerCount = 73
    CFM = 74
    CFMPercentage = 75
    CFMPrecentage = 76
    CO2 = 77
    CO2_Level = 78
    CO2_Level_High_Alarm = 79
    CO2_Level_Low_Alarm = 80
    CO2_Level_Target = 81
    CO2Actual = 82
    CO2AlarmSettings = 83
    CO2HighAlarm = 84
    CO2StartTarget = 85
    CO2Treatment = 86
    ControllerCO2_Binded = 87
    Cool_Status = 88
    count_Alive = 89
    count_bird = 90
    csLayer1Temperature = 91
    csLayer1TemperatureDelta = 92
    csLayer2Temperature = 93
    csLayer2TemperatureDelta = 94
    csLayer3Temperature = 95
    csLayer3TemperatureDelta = 96
    csLayer4Temperature = 97
    csLayer4TemperatureDelta = 98
    CURRENT_VENTILATION = 99
    CurrentLevel_CFM = 100
    CurrentVentilation = 101
    CycleStatus = 102
    CycleStatusComparison = 103
    DAILY_FEED_USAGE = 104
    DAILY_WATER_USAGE = 105
    DAY_NUM = 106
    EggsInventory = 107
    ExtendedReturnTemperature = 108
    FCR = 109
    Feed_FCR = 110
    Feed_Inventory = 111
    FeedConsumption = 112
    FeedUsage = 113
    Food_For_Day = 114
    General_High = 115
    General_Hot = 116
    General_Low = 117
    GrowthDay = 118
    Heat_Status = 119
    HeatersConsumption = 120
    HeatersTotalRuntime = 121
    HeatingUsage = 122
    HouseTemp_High_Alarm = 123
    HouseTemp_Low_Alarm = 124
    Humidity = 125
    Humidity_High_Alarm = 126
    Humidity_Low_Alarm = 127
    HUMIDITY_SETPOINT = 128
    HumidityActual = 129
    HumidityAlarmSettings = 130
    HumidityHighAlarm = 131
    HumidityTarget = 132
    HumidityTreatment = 133
    InitialBirds = 134
    Inside_Temp = 135
    Inside_Temp_Target = 136
    Inside_Weight = 137
    inventory_dead = 138
    LAST_BRD_CALC_DATE = 139
    LAST_WGT_CALC_DATE = 140
    MaxTempCurve = 141
    MaxVentilation = 142
    MaxVentilationDisplay = 143
    MetersFeedRate = 144
    MinTempCurve = 145
    MinVentilation = 146
    MinVentilationDisplay = 147
    MinVentilationReturn = 148
    Moisture = 149
    Mortality = 150
    NUMBER_OF_ACTIVE_ROOMS = 151
    NUMBER_OF_ROOMS_IN_ALARM = 152
    OutSide_Temp = 153
    OutsideTemperature1 = 154
    OutsideTemperature2 = 155
    OutsideTemperatureDisplay = 156
    PERCENT_ROOMS_IN_ALARM = 157
    PitTemperature = 158
    place_Bird_Inventory = 159
    place_Feed_Inventory = 160
    POLYGON_VENTILATION_CYCLE = 161
    Poultry_Used_Area = 162
    PrecisionLevel = 163
    Pressure1AlarmSettings = 164
    Pressure2AlarmSettings = 165
    PressureHighAlarm = 166
    PressureLowAlarm = 167
    PressureTarget = 168
    PressureValue = 169
    PSPA_PMAXA = 170
    PSPA_PMINA = 171
    ReturnTemperature = 172
    Room_Press_High_Alarm = 173
    Room_Press_Low_Alarm = 174
    Room_Press_Target = 175
    Room_Pressure = 176
    Room_Pressure_High_Alarm = 177
    Room_Pressure_Low_Alarm = 178
    Room_Pressure_Target = 179
    SET_AMMONIA = 180
    SET_AMMONIA_2 = 181
    SetPointMode = 182
    Settings_CO2High = 183
    Settings_CO2Treatment = 184
    Settings_Day = 185
    Settings_DeadBirds = 186
    Settings_humHigh = 187
    Settings_HumidityTreatment = 188
    Settings_Placement = 189
    Silo1AlarmSettings = 190
    Silo1Capacity = 191
    Silo1Weight = 192
    Silo2AlarmSettings = 193
    Silo2Capacity = 194
    Silo2Weight = 195
    Silo3AlarmSettings = 196
    Silo3Capacity = 197
    Silo3Weight = 198
    Silo4AlarmSettings = 199
    Silo4Capacity = 200
    Silo4Weight = 201
    SiloLeft1 = 202
    SiloLeft1_Alarm = 203
    SiloLeft2 = 204
    SiloLeft2_Alarm = 205
    SiloLeft3 = 206
    SiloLeft3_Alarm = 207
    SiloLeft4 = 208
    SiloLeft4_Alarm = 209
    SiloRight1 = 210
    SiloRight2 = 211
    SiloRight3 = 212
    SiloRight4 = 213
    SiloTotalWeight = 214
    Static_Pressure = 215
    Static_Pressure_Delta = 216
    Static_Pressure_Set = 217
    StaticPressure = 218
    Stocking_Density = 219
    SupplyTemperature = 220
    TargetPressure = 221
    temp_Channel_Outside = 222
    TempControllSenserAve = 223
    TEMPERATURE = 224
    TemperatureActual = 225
    TemperatureHighAlarm = 226
    TemperatureLowAlarm = 227
    TemperatureTarget = 228
    TemprtureTreatment = 229
    TotalSilo = 230
    Tunnel = 231
    Tunnel_Level = 232
    TunnelVentilation = 233
    Vent_Mode = 234
    VentilationLevel = 235
    Water_For_Day = 236
    WaterConsumption = 237
    WaterMeterAccumulated = 238
    WaterTurbulence = 239
    WaterUsage = 240
    WindSpeedDelta = 241
End Enum

''' <summary>
''' The core members take 0–2. A new core member added here would take 3 and share it with
''' AccumulatedVolume.
''' </summary>
Public Enum DashboardGlobalFields
    Mortality_InitiateBirds
    Mortality_Total
    Mortality_MortalityPercentage
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    AccumulatedVolume = 3
    GlobalTemperatureAverageOutside = 4
    NUMBER_CONTROLLERS_IN_ALARM = 5
    TOTAL_CONTROLLERS = 6
    SumVolume = 7
    ' After the two columns that its share is worked out from (clsSite.FillGlobalDashboard).
    PERCENT_CONTROLLERS_IN_ALARM = 8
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

''' <summary>
''' Only three distinct values exist: Hardware 0, Program 1 and IOMap 2. The five aliases reuse the
''' first two, so a Select Case over those three covers every name. ToString on 0 may give Hardware,
''' SystemData, HardwareSetup or System.
''' </summary>
Public Enum ConfigurationType
    Hardware
    Program
    IOMap
    ' Names that callers in other parts use: each stands for the configuration slot it means.
    ControllerInstall = Program
    ProgramData = Program
    SystemData = Hardware
    HardwareSetup = Hardware
    System = Hardware
End Enum


''' <summary>
''' Dim fields in a Structure are Public. A new instance holds DeviceID 0 and AirCapacity 0.0.
''' </summary>
Public Structure ControllerFanAirCapacityData
    Dim DeviceID As Integer
    Dim AirCapacity As Single
End Structure

''' <summary>
''' LengthUnit 0 through VolumeUnit 5 are the core values. The upper-case and plural names are
''' separate numbers, 6–17, not synonyms: TEMPERATURE_UNIT (12) is not equal to TemperatureUnit (2),
''' so comparing one with the other is False.
''' </summary>
Public Enum ControllerMainScreenUnits
    LengthUnit
    PressureUnit
    TemperatureUnit
    WeightUnit
    CapacityUnit
    VolumeUnit
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    CAPACITY_UNIT = 6
    CapacityUnits = 7
    LENGTH_UNIT = 8
    LengthUnits = 9
    PRESSURE_UNIT = 10
    PressureUnits = 11
    TEMPERATURE_UNIT = 12
    TemperatureUnits = 13
    VOLUME_RESULT_UNIT = 14
    VolumeUnits = 15
    WEIGHT_UNIT = 16
    WeightUnits = 17
End Enum


''' <summary>
''' This enum is backed by Byte, so every value must stay within 0–255. AC2000_BREEDER equals
''' BREEDER (1), while AC2000 (3) is a value of its own. The numbering is independent of
''' CONTROLLERS_MAIN_SCREEN_TYPES, where AC2000 is 0.
''' </summary>
Public Enum AC2000Type As Byte
    BROILER
    BREEDER
    PIGS
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    AC2000 = 3
    AC2000_BREEDER = BREEDER
    AC2000_BROODER = 5
    AC2000PLUS = 6
    HET_Ver2_5 = 7
    PH05 = 8
End Enum


''' <summary>
''' IDLE is 0, so a new or cleared field reads as IDLE until it is set.
''' </summary>
Public Enum ControllerLoadingState
    IDLE
    LOADING
    DONE_OK
    DONE_ERROR
End Enum

''' <summary>
''' DS_UNKNOWN is 0 and so is the default. CONNECTED carries DS_CONNECTED's value, 3.
''' </summary>
Public Enum ControllerConnectionStatus
    DS_UNKNOWN
    DS_SET_DISCONNECTED
    DS_DISCONNECTED
    DS_CONNECTED
    DS_SET_CONNECTED
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    CONNECTED = DS_CONNECTED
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
''' AC2000 here is 0, not the 3 that AC2000Type.AC2000 holds, so a value can't be carried from one
''' enum to the other by casting its number.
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
''' The square brackets let these names stand where they would clash with Visual Basic keywords. The
''' core values are OFF 0, RESET 1 and _ON 2. NoAlarm, NORMAL and Alarm_Empty all mean 0, and
''' Alarm_No means 1. Alarm, Alarm_Yes and On all mean 2. Destructive is the separate value 6.
''' </summary>
Public Enum Alarm_Status As Byte
    [OFF] = 0
    [RESET]
    [_ON]
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    Alarm = _ON
    Alarm_Empty = OFF
    Alarm_No = RESET
    Alarm_Yes = _ON
    Destructive = 6
    NoAlarm = OFF
    NORMAL = OFF
    [On] = _ON
End Enum


''' <summary>
''' Numbering starts at 1, so One_Minute is 1, One_Hour 6 and OnceADay 12, and a zero-initialised
''' field holds 0, which names no member. The same names carry different numbers in
''' CONTROLLER_HISTORY_RESULOTION (One_Hour is 5 there), so a value moves between the two enums by
''' name, not by cast.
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
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    MED_RES = 13
    OncePerNumbers = 14
    ONE_DAY = OnceADay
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

''' <summary>
''' Collect_Complete_OK is 0, so a status that was never set reads as success. A user abort is 1 and
''' the failures are 2–4.
''' </summary>
Public Enum CollectStatus
    Collect_Complete_OK
    Collect_Aborted_By_User
    Collect_Complete_With_Error
    Collect_Faild_General
    Collect_Failed_Network
End Enum


''' <summary>
''' This enum starts at 0 and also holds Three_Hours and Six_Hours. So One_Hour is 5, Three_Hours 7,
''' Four_Hours 8 and OnceADay 12.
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
''' NONE is 0 and the events take 1–12 in order. MainScreenBlinker is 13 and CollectSiloEvents is
''' 14.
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
''' ALL is 0 and F_BIN1 to F_BIN4 are 1–4, so bin number n and its member share the value n. None
''' (5) is a different value from ALL (0).
''' </summary>
Public Enum ActiveFeedBin As Byte
    ALL = 0
    F_BIN1
    F_BIN2
    F_BIN3
    F_BIN4
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    None = 5
    RNBL_FEEDBIN_NUM_DEFAULT = 6
End Enum

''' <summary>
''' This enum is backed by Short. ACTIVE, alState_On and casActive all carry LangKey_Active's value,
''' 1. No name has 6–8, and casActiveAccepted, GarverelHasCommandedHim and Start take 9–11.
''' </summary>
Public Enum AlarmState As Short
    OFF
    LangKey_Active
    HistoryEventsEvent_Reset
    WAITING
    IMMIDIATE
    MSG_ONLY
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    ACTIVE = LangKey_Active
    alState_On = LangKey_Active
    casActive = LangKey_Active
    casActiveAccepted = 9
    GarverelHasCommandedHim = 10
    Start = 11
End Enum

''' <summary>
''' Heavy (2) and Light (3) are values of their own, not aliases of F (0) or M (1).
''' </summary>
Public Enum BirdType As Byte
    F
    M
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    Heavy = 2
    Light = 3
End Enum

''' <summary>
''' This enum is backed by Byte. Every alias either repeats one of 0–10 or takes 12 or more, so a
''' value below END_OF_CARDS (11) can only be a core kind or one of its synonyms. CardID.CardKind is
''' a Short, so storing a CARD_KIND there is a widening conversion.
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
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    AC_Current = 12
    ''' <summary>
    ''' Many aliases repeat one core kind. AI, ANA and CARD_AI all equal ANALOG_IN_CARD (1), and
    ''' NONE, NULL, NA, CARD_NONE and CARD_UNDEFINED all equal NONE_CARD (0), so ToString on such a
    ''' value may return any of those names.
    ''' </summary>
    AI = ANALOG_IN_CARD
    ALARM = ALARM_CARD
    AlarmOutputs = ALARM_CARD
    AMIT_CARD = 13
    ANA = ANALOG_IN_CARD
    ANALOG_INPUT = ANALOG_IN_CARD
    ANALOG_INPUT_MULTI_RESOLUTION = 14
    ANALOG_OUTPUT = ANALOG_OUT_CARD
    ANALOG_SERIES = 15
    AnalogInputs = ANALOG_IN_CARD
    AnalogOutputGroup = 16
    AnalogOutputs = ANALOG_OUT_CARD
    AO = ANALOG_OUT_CARD
    AUGER = RELAY_CARD
    ButterflyController = 18
    C131 = 19
    C131_WOD = 20
    C_CARD_KIND_PLATINUM_PRO_BASIC = 21
    CARD_AI = ANALOG_IN_CARD
    CARD_Alarm = ALARM_CARD
    CARD_AO = ANALOG_OUT_CARD
    CARD_DI = DIGITAL_IN_CARD
    CARD_NONE = NONE_CARD
    CARD_PRESSURE = PRESSURE_CARD
    CARD_Relay = RELAY_CARD
    CARD_RLED = RLED_CARD
    CARD_RTD5 = RDT5_CARD
    CARD_Scale = SCALE_CARD
    CARD_UNDEFINED = NONE_CARD
    CardKind_Emergency = 23
    CardKind_Stir = 24
    CODE_EXTOUTCARD = 25
    Current_Local_Temp = ANALOG_IN_CARD
    Current_Trans_Temp = DIGITAL_IN_CARD
    DC_Motor = 28
    DCS = 29
    DI = DIGITAL_IN_CARD
    DIGITAL_CARD_4_IN_4_OUT = 30
    DIGITAL_INPUT = DIGITAL_IN_CARD
    DIGITAL_INPUT_CARD = DIGITAL_IN_CARD
    DIGITAL_OUTPUT = 31
    DigitalInputs = DIGITAL_IN_CARD
    DRY_CONTACT_CARD = 32
    eCK_URI = 33
    IBTS = 34
    INPUT_CRH = ANALOG_OUT_CARD
    INPUT_Pressure = PRESSURE_CARD
    IO = ANALOG_IN_CARD
    L_DIMMER_CONTROL = 37
    MAX733 = 38
    MC23 = 39
    NA = NONE_CARD
    NONE = NONE_CARD
    NULL = NONE_CARD
    OUTPUT_Relay = RELAY_CARD
    PlatinumDriveController = 40
    Potentiometer = 41
    Pressure = PRESSURE_CARD
    PRO_AOUT = 42
    PWM = 43
    RBP_AVI = 44
    RBP_DC = 45
    RBP_ExpWAG = 46
    rCARD_AC_TUNNEL = 47
    rCARD_STIR_FAN = 48
    REGULAR_INPUT = 49
    RELAY = RELAY_CARD
    RELAY_16_DIGITAL_OUT = 50
    RELAY_4_DRY_CONTACT_OUT = 51
    RelayCard = RELAY_CARD
    Relays = RELAY_CARD
    RLed = RLED_CARD
    RLedCard = RLED_CARD
    RTD5 = RDT5_CARD
    RTU_OUT_8_DI_REVERSED = 53
    Scale = SCALE_CARD
    Scale_w_T_H = 54
    Scales = SCALE_CARD
    SILO = 55
    SYSTEM = 56
    Therapy = VIRTUAL_CARD
    THERMOSTAT_DIGITAL = 58
    UNI_IO_CARD = 59
    UNIV_ANALOG_OUT = 60
    UNIV_DIGITAL_8_IN_8_OUT = 61
    V_22DI_22RO = 62
    Ventus_Controller = 63
    Virtual_IO_Card = 64
    VIRTUAL_PRO = 65
End Enum


''' <summary>
''' Cubic, Liter, M3 and Metric all equal M3H (0), so only M3H and CFM (1) are distinct values and a
''' two-case Select covers the enum.
''' </summary>
Public Enum CapcityUnits As Byte
    M3H
    CFM
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    Cubic = M3H
    Liter = M3H
    M3 = M3H
    Metric = M3H
End Enum

''' <summary>
''' NOT_EXIST is 0, so a new field reads as not existing.
''' </summary>
Public Enum EXIST_STATUS As Byte
    NOT_EXIST
    EXIST
End Enum


#Region "Errors related"
''' <summary>
''' The ordinals 0–5 follow declaration order, from ErrCode 0 to ErrMessageLang 5. Each text column
''' is followed by its Lang counterpart.
''' </summary>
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

''' <summary>
''' AttributeName 0 and AttributeValue 1 are different values from Name (2) and Value (3), so the
''' two pairs aren't interchangeable.
''' </summary>
Public Enum Attributes_COLUMNS As Byte
    AttributeName
    AttributeValue
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    Name = 2
    Value = 3
End Enum


Public Enum AnalogSensorsFunction
    None
    Inside
    Outside
End Enum

''' <summary>
''' Time_Only is 0 and All is 10. The aliases repeat Time_Only (0), Date_only (2) or Day_Time (4),
''' except VBHour, which is 19.
''' </summary>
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
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    DAT = Date_only
    Date_ = Date_only
    DATE_PART_DATE = Date_only
    DateAndTime = Day_Time
    TIME = Time_Only
    Time_ = Time_Only
    Time_Of_Day = Time_Only
    TimeOnly = Time_Only
    VBHour = 19
End Enum

''' <summary>
''' Files is 0 and XMLAndFiles is 1. The other names are separate values 2–9, none equal to either
''' of those, so XMLFile (9) is not Files.
''' </summary>
Public Enum DataLoadingType
    Files ' Ver[0] only
    XMLAndFiles
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    BasicMetadata = 2
    Generic = 3
    IrrigationMetaData = 4
    None = 5
    RESOURCES = 6
    xml = 7
    XMLCurrentMemory = 8
    XMLFile = 9
End Enum

''' <summary>
''' None is set to -1, so Controller_Ver_Mismatch takes 0 and Uplaod_Table, the last member, takes
''' 25. A zero-initialised field therefore reads as Controller_Ver_Mismatch, not None, so None has
''' to be assigned explicitly.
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
''' The members are positions 0–53 in declaration order, with ENDLIST at 53, and the aliases
''' continue from 54. The three table-version enums below insert members, so one name has a
''' different number in each: SHORTAGE_DELAY is 37 here, 38 in Ver3 and 41 in Ver4 and Ver5, and
''' U_AS_PSI_1 is 67 here but 69 in Ver3. Translate a value between them by name.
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
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    CLOSE_IN_QTY_OFFSET = 54
    DEPOSIT_FLOOR_TYPE = 55
    MAX_ALARM_HUM_VALUE = 56
    MAX_QTY_SETPOINT = 57
    MAX_RH_SETPOINT = 58
    MIN_QTY_SETPOINT = 59
    MIN_TEMP_DIFFERENCE = 60
    QTY_ALERT_OFFSET = 61
    QTY_POINT_LOADED = 62
    SMS_TYPE = 63
    TEMP_DIFFERENCE = 64
    TEMP_UNIT_TYPE = 65
    TIME_TO_CLOSE = 66
    U_AS_PSI_1 = 67
    U_AS_PSI_2 = 68
    U_AS_WEIGHT_1 = 69
End Enum


''' <summary>
''' This is the same list as EnumAlarmSetting with SHORTAGE_PERIOD inserted after SHORTAGE. So
''' SHORTAGE_PERIOD is 37, every later member is one higher (ENDLIST is 54), and the aliases start
''' at 55.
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
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    CLOSE_IN_QTY_OFFSET = 55
    DEPOSIT_FLOOR_TYPE = 56
    MAX_ALARM_HUM_VALUE = 57
    MAX_QTY_SETPOINT = 58
    MAX_RH_SETPOINT = 59
    MIN_QTY_SETPOINT = 60
    MIN_TEMP_DIFFERENCE = 61
    PRIMARY_TYPE = 62
    QTY_ALERT_OFFSET = 63
    QTY_POINT_LOADED = 64
    SMS_TYPE = 65
    TEMP_DIFFERENCE = 66
    TEMP_UNIT_TYPE = 67
    TIME_TO_CLOSE = 68
    U_AS_PSI_1 = 69
    U_AS_PSI_2 = 70
    U_AS_WEIGHT_1 = 71
End Enum
''' <summary>
''' Three feeder-overtime members come after FEED_OVERFLOW_RELAY (14) as 15–17, together with Ver3's
''' SHORTAGE_PERIOD. So HEADER_AUGER_EMPTY_ALARM moves from 15 to 18, ENDLIST moves from 53 to 57,
''' and the aliases start at 58.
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
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    LAYING_RECOVERY_SYSTEM_STATE = 58
    LAYING_VENTILATION_REDUCE_CHECK_SOURCE = 59
    LAYINGFS_MINSPEED = 60
    LAYINGGRID_EQRATIO_VACUMALARMLIMIT = 61
    LAYINGGRID_HIGH_RECOGNITION_CONFIRM_SWITCH = 62
    LAYINGGRID_HYSTERESIS = 63
    LAYINGGRID_MOTORPAUSE_VENTMOTOROFF = 64
    LAYINGGRID_MOTORPAUSE_VENTMOTOROFF_FSMIN = 65
    LAYINGGRID_MOTORPAUSE_VENTMOTORON = 66
    LAYINGGRID_MOTORPAUSE_VENTMOTORON_FSMIN = 67
    LAYINGGRID_OPERATION_MODE = 68
    LAYINGGRID_PULSE_BUSY = 69
    LAYINGGRID_SILENCE_ON_OFF = 70
    LAYINGGRID_VACUMALARMLIMIT = 71
    LAYINGGRID_WEIGHT = 72
    U_AS_PSI_1 = 73
    U_AS_PSI_2 = 74
    U_AS_WEIGHT_1 = 75
End Enum

''' <summary>
''' This matches EnumAlarmSettingTableVer4 up to WOD_ALARM_SHUTDOWN (56). HEADER_AMONIA_SENSOR_ALARM
''' is set to 62, so no name has 57–61. ENDLIST is therefore 64, which is neither Ver4's 57 nor the
''' count of members before it.
''' </summary>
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
    ''' From here on the numbers are explicit. A member added between WOD_ALARM_SHUTDOWN and this
    ''' line would take 57 and leave everything below unchanged.
    ''' </summary>
    HEADER_AMONIA_SENSOR_ALARM = 62
    AMMONIA_SENSOR_HIGH = 63
    ENDLIST = 64
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    CO2Setpoint = 65
    PSH = 66
    PSL = 67
End Enum


''' <summary>
''' This enum is backed by Byte and starts at 2, so 0 and 1 name no member and a zero-initialised
''' field matches none. PumpCurve (4) comes after CURVEPOINT_3 (3).
''' </summary>
Public Enum CurvePoint As Byte
    CURVEPOINT_2 = 2 ' Orginal was CURVE_POINT_17 = OnePoint 
    CURVEPOINT_3 = 3
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    PumpCurve = 4
End Enum

Public Enum CurveSelector As Byte
    BROILER     '      'BROILER
    TURKEY       '     'TURKEY curve
    BREEDER        '   'BREEDER curve
End Enum

''' <summary>
''' Every member is numbered explicitly, so reordering the lines changes nothing. An unset field
''' holds DB_VALIDATE_DONE (0), not DB_IDLE (5).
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

''' <summary>
''' The members match the DataGridView events CellClick, CellEnter and CellEndEdit, as values 0–2.
''' </summary>
Public Enum DataGridViewEvents
    CellClick
    CellEnter
    CellEndEdit
End Enum

''' <summary>
''' InRange is 0, so a default result means neither limit was crossed.
''' </summary>
Public Enum BelowMinOrOverMax
    InRange
    BelowMin
    OverMax
End Enum
''' <summary>
''' Only two values exist, DATA_TO_CONTROLLER 0 and DATA_TO_PC 1, and every alias repeats one of
''' them. A Select Case on those two covers every name. A later Case naming an alias of a value
''' already matched is never reached, because the first matching Case wins.
''' </summary>
Public Enum DataDirection
    DATA_TO_CONTROLLER
    DATA_TO_PC
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    BufferToMemory = DATA_TO_PC
    BufferToVariable = DATA_TO_PC
    ByteToStructure = DATA_TO_PC
    ControllerToCAB = DATA_TO_PC
    ControllerToPc = DATA_TO_PC
    ControllerToProperty = DATA_TO_PC
    ConvertForTablet = DATA_TO_PC
    ConvertForTransmit = DATA_TO_CONTROLLER
    CopyToController = DATA_TO_CONTROLLER
    DATA_RECEIVED = DATA_TO_PC
    DATA_TRANSMITTED = DATA_TO_CONTROLLER
    DataReceived = DATA_TO_PC
    DataTableToBuffer = DATA_TO_CONTROLLER
    DataToStruct = DATA_TO_PC
    DataTransmit = DATA_TO_CONTROLLER
    DeviceToUILayer = DATA_TO_PC
    DIR_GET = DATA_TO_PC
    DIR_SET = DATA_TO_CONTROLLER
    eFromControllerToDataGrid = DATA_TO_PC
    eFromDataGridToController = DATA_TO_CONTROLLER
    enDataToTable = DATA_TO_CONTROLLER
    enTableToData = DATA_TO_CONTROLLER
    eReadFromLocalBuffer = DATA_TO_PC
    FROM_METHOD_RETURN = DATA_TO_PC
    From_Struct_To_UC = DATA_TO_CONTROLLER
    from_system_to_array = DATA_TO_PC
    FROM_TABLE_TO_BUFFER = DATA_TO_PC
    From_UC_To_Struct = DATA_TO_PC
    FromApplicationToController = DATA_TO_CONTROLLER
    FromArrayToData = DATA_TO_PC
    FromBufferToVariable = DATA_TO_PC
    FromByteArray = DATA_TO_PC
    FromByteArrayToElement = DATA_TO_PC
    FromByteArrayToStruct = DATA_TO_PC
    FromByteArrayToStructure = DATA_TO_PC
    FromBytesToDataTable = DATA_TO_PC
    FromByteToAny = DATA_TO_PC
    FromByteToElement = DATA_TO_PC
    FromClassToBuffer = DATA_TO_CONTROLLER
    FromController = DATA_TO_PC
    FromControllerToApplication = DATA_TO_PC
    FromControllerToMemory = DATA_TO_PC
    FromControllerToObject = DATA_TO_PC
    FromControllerToPC = DATA_TO_PC
    FromControllerToTable = DATA_TO_PC
    FromControlToWindows = DATA_TO_PC
    FromConverterBuffer = DATA_TO_PC
    Fromdatagrir = DATA_TO_CONTROLLER
    FromDataToArray = DATA_TO_CONTROLLER
    FromDevice = DATA_TO_PC
    FromDeviceToGrid = DATA_TO_PC
    FromDeviceToPC = DATA_TO_PC
    FromDeviceValuesIntoGUI = DATA_TO_PC
    FromDTCToMemoryStructure = DATA_TO_PC
    FromElementToByteArray = DATA_TO_CONTROLLER
    FromGridToDevice = DATA_TO_CONTROLLER
    FromObject = DATA_TO_CONTROLLER
    FromObjectToController = DATA_TO_CONTROLLER
    FromOriginal = DATA_TO_PC
    FromPCToController = DATA_TO_CONTROLLER
    FromPCToDevice = DATA_TO_CONTROLLER
    FromProcessToTable = DATA_TO_PC
    fromRAMtoClass = DATA_TO_CONTROLLER
    FromReceivedBufferToVariable = DATA_TO_PC
    FromTable = DATA_TO_CONTROLLER
    FromTableToClass = DATA_TO_PC
    FromTableToProcess = DATA_TO_CONTROLLER
    FromTableToStruct = DATA_TO_CONTROLLER
    FromVariableToSendBuffer = DATA_TO_CONTROLLER
    GetData = DATA_TO_PC
    [In] = DATA_TO_CONTROLLER
    LoadFromDb = DATA_TO_PC
    MemoryToBuffer = DATA_TO_CONTROLLER
    NET_TO_STRUCTURE = DATA_TO_PC
    OBJECT_TO_BUFFER = DATA_TO_CONTROLLER
    ObjectToBuffer = DATA_TO_PC
    Out = DATA_TO_PC
    OutputData = DATA_TO_CONTROLLER
    PCToDevice = DATA_TO_CONTROLLER
    PropertyToController = DATA_TO_CONTROLLER
    Read = DATA_TO_PC
    ReadFromController = DATA_TO_PC
    ReadFromDevice = DATA_TO_PC
    Receive = DATA_TO_PC
    ReceiveData = DATA_TO_PC
    Retrieve = DATA_TO_PC
    Rx = DATA_TO_PC
    SEND = DATA_TO_CONTROLLER
    SendToController = DATA_TO_CONTROLLER
    SetData = DATA_TO_CONTROLLER
    SHORT_TO_WORD = DATA_TO_CONTROLLER
    StructToData = DATA_TO_CONTROLLER
    StructToTable = DATA_TO_PC
    TableToStruct = DATA_TO_CONTROLLER
    TO_CONTROLLER = DATA_TO_CONTROLLER
    to_PC = DATA_TO_PC
    ToByteArray = DATA_TO_CONTROLLER
    ToConverterBuffer = DATA_TO_CONTROLLER
    ToDevice = DATA_TO_CONTROLLER
    ToOriginal = DATA_TO_CONTROLLER
    ToTable = DATA_TO_PC
    Transmit = DATA_TO_CONTROLLER
    TransmitData = DATA_TO_CONTROLLER
    Tx = DATA_TO_CONTROLLER
    VariableToBuffer = DATA_TO_CONTROLLER
    WindowsToDevice = DATA_TO_PC
    WindowToLocalArray = DATA_TO_CONTROLLER
    WORD_TO_SHORT = DATA_TO_PC
    Write = DATA_TO_CONTROLLER
    WriteToBuffer = DATA_TO_CONTROLLER
    WriteToDevice = DATA_TO_CONTROLLER
End Enum

''' <summary>
''' Dim fields are Public. A new instance holds 0 for the block number, size and offset.
''' </summary>
Public Structure CommunicationBlockAttribute
    Dim BlockNumber As Integer
    Dim BlockSize As Integer
    Dim BlockOffset As Integer
End Structure

''' <summary>
''' The explicit layout packs four bytes: GroupID at byte 0, DeviceNumber across bytes 1–2, IOType
''' (a Byte enum) at byte 3, and v spanning all four. On a little-endian machine, with DeviceNumber
''' from 0 to 32767, v = GroupID + DeviceNumber × 256 + IOType × 16777216. For example, group 2,
''' device 5 and AnalogInput (4) give 67110146. Writing v rewrites all three fields at once.
''' </summary>
<StructLayout(LayoutKind.Explicit)> _
Public Structure DeviceID
    <FieldOffset(0)> Public GroupID As Byte
    <FieldOffset(1)> Public DeviceNumber As Short
    <FieldOffset(3)> Public IOType As DeviceIOType
    <FieldOffset(0)> Public v As Integer
    ' The same four bytes as v, under the name that DevicesGroupsManager, DeviceManager, SmartTables and PlatinumPro read (a property, so that sizeof counts them once).
    Public Property DeviceID As Integer
        Get
            Return v
        End Get
        Set(value As Integer)
            v = value
        End Set
    End Property
End Structure

''' <summary>
''' GroupID is a Short here but a Byte in DeviceID, so a group above 255 can't be stored in the
''' packed form.
''' </summary>
Public Structure DeviceGroupDefinition
    Dim GroupID As Short
    Dim MaxDevicesForGroup As Short
    Dim DeviceTypeForOutputIs As OutputDeviceTypeIs
    Dim DeviceTypeForInputIs As InputDeviceTypeIs
End Structure

''' <summary>
''' This pairs a packed DeviceID with where the sensor is wired: absolute channel, card slot, card
''' and box. Each location field is a Short that starts at 0.
''' </summary>
Public Structure ConnectedSensors
    Dim SensorID As DeviceID
    Dim AbsChannel As Short
    Dim CardSlotNumber As Short
    Dim CardNumber As Short
    Dim BoxNumber As Short
End Structure

''' <summary>
''' The two String fields start as Nothing in a new instance, while the Short fields start at 0.
''' </summary>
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
    ''' <summary>
    ''' This is False in a new instance, meaning not big-endian.
    ''' </summary>
    Dim IsBigEndian As Boolean
    Dim DeviceType As Integer
    Dim DeviceSubType As Integer
End Structure
