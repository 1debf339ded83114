/*
 * Shared enums, value structs and one delegate that the rest of the program uses to name
 * controller types, alarm and connection states, collect resolutions, hardware cards and devices,
 * grid settings and table column positions. Most enums take implicit values, so a member's number
 * depends on its position in the declaration, and adding a member in the middle shifts every later
 * value. The explicit-layout structs place small fields over one integer, so an identifier can be
 * read or written either as its parts or as a single packed number.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace DalnoMex
{
    public enum AC2000Type : byte {BROILER, BREEDER, PIGS };
    public enum ActionToPerformInUpperLevel { None, ShowCalender, UpdateGrid };
    public enum ActiveFeedBin : byte { ALL, F_BIN1, F_BIN2, F_BIN3, F_BIN4 };
    /// <summary>
    /// Backed by short, so each value takes two bytes; the implicit values run OFF 0, ACTIVE 1,
    /// RESET 2, WAITING 3, IMMIDIATE 4, MSG_ONLY 5.
    /// </summary>
    public enum AlarmState: short { OFF = 0, ACTIVE, RESET, WAITING, IMMIDIATE, MSG_ONLY};
    /// <summary>
    /// Not interchangeable with AlarmState by casting: RESET is 1 here but 2 there, and _ON (2)
    /// would cast to AlarmState.RESET.
    /// </summary>
    public enum Alarm_Status : byte { OFF, RESET, _ON };
    public enum AnalogSensorsFunction { None, Inside, Outside};
    public enum Attributes_COLUMNS:byte { AttributeName, AttributeValue };
    public enum BelowMinOrOverMax { InRange, BelowMin, OverMax};
    
    /// <summary>
    /// Values run NONE_CARD 0 to RDT5_CARD 9, and END_OF_CARDS is 10, one past the last real kind.
    /// </summary>
    public enum CARD_KIND : byte { NONE_CARD=0, ANALOG_IN_CARD, DIGITAL_IN_CARD, ANALOG_OUT_CARD, SCALE_CARD, PRESSURE_CARD, ALARM_CARD, RELAY_CARD, VIRTUAL_CARD, RDT5_CARD, END_OF_CARDS};
    /// <summary>
    /// Starts at 1, so default(COLLECT_RESULOTION) is 0 and names no member; the values run
    /// One_Minute 1 through OnceADay 12.
    /// </summary>
    public enum COLLECT_RESULOTION : byte
    {
        One_Minute = 1,
        Five_Minutes,
        Ten_Minutes,
        Fifteen_Minutes,
        Thirty_Minutes,
        One_Hour,
        Two_Hours,
        Four_Hours,
        Eight_Hours,
        Ten_Hours,
        Twelve_Hours,
        OnceADay
    }
    public enum COLLECT_RESULOTION_TIME_FORMAT { InMiliSecoconds, InSecoconds, InHour, InTime};
    public enum CONFIG_SET { Save_And_Load=0, Main_Screen,Main_Screen_Field, Tables_Colors, Sms, Control, Collect, Collect_Tables, Font, Globals, Columns_width};
    /// <summary>
    /// Names overlap ControllerType but the numbers do not: PLATINUM_PRO is 2 here and 20 there,
    /// and RFS6 is 6 here and 5 there.
    /// </summary>
    public enum CONTROLLERS_MAIN_SCREEN_TYPES { AC2000, PLATINUM_2_23, PLATINUM_PRO, PLATINUM_2_82, PLATINUM_PIGS, SMART, RFS6 };

    /// <summary>
    /// Starts at 0 and has Three_Hours and Six_Hours but no Ten_Hours, so the numbers differ from
    /// COLLECT_RESULOTION for most names: One_Hour is 5 here and 6 there, while Four_Hours (8),
    /// Twelve_Hours (11) and OnceADay (12) happen to match. Converting between the two must go by
    /// name, not by number.
    /// </summary>
    public enum CONTROLLER_HISTORY_RESULOTION : byte
    {
        One_Minute = 0,
        Five_Minutes,
        Ten_Minutes,
        Fifteen_Minutes,
        Thirty_Minutes,
        One_Hour,
        Two_Hours,
        Three_Hours,
        Four_Hours,
        Six_Hours,
        Eight_Hours,
        Twelve_Hours,
        OnceADay
    }

    public enum CapcityUnits : byte { M3H, CFM};

    /// <summary>
    /// CardKind occupies bytes 0 to 1, CardNumber bytes 2 to 3, and CardID_Renamed covers all four
    /// bytes. On a little-endian machine CardKind 3 with CardNumber 2 reads back as 0x00020003,
    /// which is 131075.
    /// </summary>
    [StructLayout(LayoutKind.Explicit)]
    public struct CardID
    {
        [FieldOffset(0)]
        public Int16 CardKind;
        [FieldOffset(2)]	// 1 + 1
        public Int16 CardNumber;
        [FieldOffset(0)]	// 1 + 1
        public int CardID_Renamed;
    }
    /// <summary>
    /// The error codes are large negative numbers counting up from EC_Start (-10000) to
    /// EC_NotDefined (-9993), so none of them can be confused with EC_NoError (0).
    /// </summary>
    public enum CheckValidErrorCodes
    {
        EC_Start = -10000,
        EC_EmptyCell = -9999,
        EC_NotNumeric = -9998,
        EC_NotInRange = -9997,
        EC_Negative = -9996,
        EC_NotInteger = -9995,
        EC_DeviceAssigned = -9994,
        EC_NotDefined = -9993,
        EC_NoError = 0x00								// NO ERROR (SUCCESS)
    }
    /// <summary>
    /// Collect_Errors is 0 and Collect_Errors_None is the last member (16), so a default value is
    /// Collect_Errors, not the "none" member. The list mixes Err and Info entries under one
    /// numbering.
    /// </summary>
    public enum CollectErrorsType
    {
        Collect_Errors = 0,
        Collect_Err_General,
        Collect_Err_Create_Database,
        Collect_Err_General_Table,
        Collect_Err_Read_Table,
        Collect_Err_Save_Exception,
        Collect_Err_Save_Files,
        Collect_Err_GrowthDay,
        Collect_Err_CopyData,
        Collect_Err_Update_Database,
        Collect_Info_Messages,
        Collect_Info_No_Table_Selected_For_Files,
        Collect_Err_Update_Indexes,
        Collect_Err_Load_DB_To_Table,
        Collect_Err_LoadDataToFastDataTable,
        Collect_Err_LoadCollectDataToDatabase,
        Collect_Errors_None
    }

    /// <summary>
    /// Every value is written explicitly, so reordering the members does not change what each
    /// number means.
    /// </summary>
    public enum CollectStatus : int
    {
        Collect_Complete_OK = 0,
        Collect_Aborted_By_User = 1,
        Collect_Complete_With_Error = 2,
        Collect_Faild_General = 3,
        Collect_Failed_Network = 4,

    }
    public enum Column_Special_Presentation { DateColumn, TextColumn };

    public struct CommunicationBlockAttribute
    {
        public int BlockNumber;
        public int BlockSize;
        public int BlockOffset;
    }
    public enum ConfigurationType { Hardware = 0, Program, IOMap };

    /// <summary>
    /// Embeds a DeviceID by value, so the sensor's packed identifier travels in the same struct as
    /// its channel, slot, card and box numbers.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct ConnectedSensors
    {
        public DeviceID SensorID;
        public Int16 AbsChannel;
        public Int16 CardSlotNumber;
        public Int16 CardNumber;
        public Int16 BoxNumber;
    }

    /// <summary>
    /// A default value is OFFLINE (0), not NONE, which is 3.
    /// </summary>
    public enum ConnectionStatus { OFFLINE, CONNECTED, DISCONNECTED, NONE };
    /// <summary>
    /// A default value is DS_UNKNOWN (0); the DS_SET_ members are separate values from the plain
    /// DS_DISCONNECTED and DS_CONNECTED.
    /// </summary>
    public enum ControllerConnectionStatus { DS_UNKNOWN, DS_SET_DISCONNECTED, DS_DISCONNECTED, DS_CONNECTED, DS_SET_CONNECTED};

    [StructLayout(LayoutKind.Sequential)]
    public struct ControllerFanAirCapacityData
    {
        public int DeviceID;
        public float AirCapacity;
    }

    public enum ControllerInfoCheckLevel { CheckAll, CheckTypeOnly, CheckIDOnly, CheckMajorOnly, CheckMajorAndMinor, CheckMajorAndID, CheckMajorAndMinorAndID, CheckProcessTypeDiffOnly }
    public enum ControllerLoadingState:int { IDLE=0, LOADING, DONE_OK, DONE_ERROR };
    public enum ControllerMainScreenUnits { LengthUnit, PressureUnit, TemperatureUnit, WeightUnit, CapacityUnit, VolumeUnit };
    public enum ControllerTableFunctionalityType { Calibration_Table, Setting_Table, Calibration_And_Setting, NONE };
    
    /// <summary>
    /// The numbers are not declared in ascending order: PLATINUM_PRO (20) follows ELEMENT (47), and
    /// RSW2 is 4. Enum.GetValues returns the members sorted by value, not in this order.
    /// </summary>
    public enum ControllerType
    {
        NONE = 0,
        AC2000_PIG = 1,
        AC2000_BROILER = 2,
        AC2000_BREEDER = 3,
        AC2000_HP_BROILER = 8,
        AC2000_PLUS_BREEDER = 30,
        AC2000_PLUS_BROILER = 31,
        AC2000_PLUS_PIG = 32,
        PIGGUARD = 44,
        SUPERGUARD = 45,
        ELEMENT = 47,
        PLATINUM_PRO = 20,
        PLATINUM_PLUS = 23,
        PLATINUM_2_82 = 28,
        PLATINUM_PIGS = 46,
        /// <summary>
        /// The hex literals are ordinary values: RSW2 is 4, RFS6 is 5 and COMMUNICATOR_TYPE is 127.
        /// </summary>
        RSW2 = 0x4,
        VIRTUAL_RSW2_GP = 401,
        VIRTUAL_RSW2_BRO = 402,
        VIRTUAL_RSW2_BRE = 403,
        SMART = 61,
        RFS6 = 0x5,
        COMMUNICATOR_TYPE = 0x7f,
        DESIGN_CONTROLLER = 666,


        /// <summary>
        /// Marker values bracket the virtual types: the platinum members lie strictly between 1100
        /// and 1121, and the RFS6 members lie between 1122 and the following end marker.
        /// </summary>
        VIRTUAL_CONTROLS_TYPES_START = 1000,

        VIRTUAL_PLATINUM_CONTROLS_START = 1100,
        PLATINUM_PLUS_BROILER_PRECISION = 1101,
        PLATINUM_PLUS_BREEDER_PRECISION = 1102,
        PLATINUM_PLUS_AC2000_3G_PRECISION = 1103,
        PLATINUM_PLUS_PRO_BROILER_PRECISION = 1104,
        PLATINUM_PLUS_PRO_TOUCH_PRECISION = 1105,
        PLATINUM_PLUS_PIGS_PRECISION = 1106,
        PLATINUM_PLUS_LAYERS_PRECISION = 1107,

        PLATINUM_PLUS_BROILER_STANDARD = 1108,
        PLATINUM_PLUS_BREEDER_STANDARD = 1109,
        PLATINUM_PLUS_AC2000_3G_STANDARD = 1110,
        PLATINUM_PLUS_PRO_BROILER_STANDARD = 1111,
        PLATINUM_PLUS_PRO_TOUCH_STANDARD = 1112,
        PLATINUM_PLUS_PRO_BREEDER_STANDARD = 1113,
        PLATINUM_PLUS_PIGS_STANDARD = 1114,
        PLATINUM_PLUS_PRO_LAYER_PRECISION = 1115,
        PLATINUM_PLUS_PRO_BREEDER_PRECISION = 1116,
        PLATINUM_PLUS_PRO_PIGS_PRECISION = 1117,
        PLATINUM_PLUS_LAYERS_STANDARD = 1118,
        PLATINUM_PLUS_PRO_LAYERS_STANDARD = 1119,
        PLATINUM_PLUS_PRO_PIGS_STANDARD = 1120,

        VIRTUAL_PLATINUM_CONTROLS_END = 1121,
        VIRTUAL_RFS6_CONTROLS_START = 1122,
        /// <summary>
        /// Implicit values follow 1122, so RFS6_SINGLE_LINE is 1123, RFS6_MULTI_LINE is 1124,
        /// VIRTUAL_RFS6_CONTROLS_END is 1125, VIRTUAL_CONTROLS_TYPES_END is 1126 and ALL is 1127.
        /// Inserting a member here would shift all of them.
        /// </summary>
        RFS6_SINGLE_LINE,
        RFS6_MULTI_LINE,
        VIRTUAL_RFS6_CONTROLS_END,
        VIRTUAL_CONTROLS_TYPES_END,
        ALL
    }
    public enum ControllerTypeFamily : int { BREEDER, BROILER, PIGS, AC3G, SGPG, ELEMENT, AC2000, RSW2, RFS6, PLATINUM }

    /// <summary>
    /// A default value is VALIDATE_DONE (0), not IDLE (5).
    /// </summary>
    public enum ControllersValidationStates { VALIDATE_DONE , VALIDATE_SUCCEEDED, VALIDATE_FAILED, VALIDATE_START, VALIDATING, IDLE };
    public enum CountdownEventsID : int
    {
        NONE = 0,
        AutoCollectStart = 1,
        AutoCollectTurnOffFinishedMessage = 2,
        ApplicationShutdown = 3,
        ShowAlarms = 4,
        ShowReminder = 5,
        LoadMainScreen = 6,
        UpdateMainScreenAlarm = 7,
        UpdateStatusBar = 8,
        UpdateCOMStatus = 9,
        EnterLostConnectionToSiteMode = 10,
        HouseLost = 11,
        LeaveLostConnectionToSiteMode = 12,
        MainScreenBlinker = 13,
        CollectSiloEvents = 14

    }

    /// <summary>
    /// Only 2 and 3 are named, so default(CurvePoint) is 0, which is not a member.
    /// </summary>
    public enum CurvePoint : byte { CURVEPOINT_2 = 2, CURVEPOINT_3 = 3};
    public enum CurveSelector : byte { BROILER, TURKEY, BREEDER};

    /// <summary>
    /// None is -1, so default(DOWNLOAD_UPLOAD_ERRORS) is Controller_Ver_Mismatch (0), not None.
    /// </summary>
    public enum DOWNLOAD_UPLOAD_ERRORS { None = -1, Controller_Ver_Mismatch=0, Table_Ver_Mismatch,TempDefinition_Table, Failed_To_Read_Table_Settings, Failed_To_Transmit_Table_Settings, Uplaod_Failed, File_Not_Found, Controller_Type_Mismatch, General_Error, Table_Not_Found, Failed_To_Copy_Table_Data, Failed_To_Read_Table_Data};

    /// <summary>
    /// Shares its first names and values with DOWNLOAD_UPLOAD_ERRORS only through Uplaod_Failed
    /// (5). After that they diverge: Load_Controller_Setting is 6 here, File_Not_Found is 7 here
    /// but 6 there, so casting between the two is wrong past 5.
    /// </summary>
    public enum DOWNLOAD_UPLOAD_SETTING_MESSAGES { None=-1, Controller_Ver_Mismatch=0,Table_Ver_Mismatch,
    TempDefinition_Table,Failed_To_Read_Table_Settings
    ,Failed_To_Transmit_Table_Settings,Uplaod_Failed, Load_Controller_Setting,File_Not_Found,  
    Create_Target_Tables_List,
    Controller_Type_Mismatch,
    General_Error, Table_Not_Found, Create_SettingFile,
    Add_Data_To_SettingFile, Failed_To_Copy_Table_Data, 
    Failed_To_Read_Table_Data,Downloading,Uploading,Finish_Download,Finish_Upload, DownloadDataFromTable, DownloadAbortByUser, UploadAbortByUser,ReadHouseSettingFromFile, ReadTableDataFromSettingsFile ,Uplaod_Table};

    public enum DashboardAlarmFields { Alarm_House, Alarm_Room, Alarm_Day, Alarm_Time, Alarm_Message, Alarm_IsActive};
    public enum DashboardGlobalFields { Mortality_InitiateBirds, Mortality_Total, Mortality_MortalityPercentage};
    /// <summary>
    /// The silo fields come in triples starting at 16, so Silo_Current_n is 16 + 3 × (n − 1). For
    /// example, Silo_Current_3 is 22 and Silo_LowAlarm_3 is 23. The mortality names also exist in
    /// DashboardGlobalFields with different numbers: Mortality_InitiateBirds is 33 here but 0
    /// there.
    /// </summary>
    public enum DashboardHouseFields { CO2_Current, CO2_Target, CO2_HighAlarm, Humidity_Current, Humidity_Target, Humidity_HighAlarm, Temperature_Current,
    Temperature_Target, Temperature_LowAlarm, Temperature_HighAlarm, Water_Daily, Feed_Daily, Bird_Weight_Avg, Heaters_Total, Vent_CurrentLevel, Vent_IsTunnelMode,
    Silo_Current_1, Silo_LowAlarm_1, Silo_Max_1, Silo_Current_2, Silo_LowAlarm_2, Silo_Max_2, Silo_Current_3, Silo_LowAlarm_3, Silo_Max_3, Silo_Current_4, Silo_LowAlarm_4,
    Silo_Max_4, FCR_Current, Pressure_Current, Pressure_Target, Pressure_LowAlarm, Pressure_HighAlarm, Mortality_InitiateBirds, Mortality_Total, Mortality_SitePercentage,
    Livablity_Percents, Growth_Day, Silo_Current_Total , Vent_Level_CFM , Vent_Level_Percents , Vent_Cycle};

    public enum DashboardUnitTypesFields { TableName, FieldKey, FieldUnityType};

    public enum DataDirection { DATA_TO_CONTROLLER =0, DATA_TO_PC };

    public enum DataGridViewEvents { CellClick =0, CellEnter, CellEndEdit };

    public enum DataLoadingType { Files, XMLAndFiles };
    
    public enum DataToCollect {MainScreen, SiloEvents };

    /// <summary>
    /// Mirrors ControllersValidationStates position for position, with a DB_ prefix, so each member
    /// has the same number as its counterpart, from DB_VALIDATE_DONE 0 to DB_IDLE 5.
    /// </summary>
    public enum DatabaseValidationStates { DB_VALIDATE_DONE, DB_VALIDATE_SUCCEEDED, DB_VALIDATE_FAILED, DB_VALIDATE_START, DB_VALIDATING, DB_IDLE }
    public enum Date_Part { Time_Only, Time_Without_Seconds, Date_only, Day_Only, Day_Time, Day_Time_Without_Seconds, Year, Year_Month, Month, Day, All };

    // This struct defines the configuration of each group used for report the controller how the groups
    // of sensors, output devices and input devices are built.
    // The id of the struct (the position in the array) must be increase by 1.
    // Members:
    // GroupID -				Group ID.
    // MaxDevicesForGroup -		Maximum device for each group.
    // DeviceTypeForOutputIs -	This is digital or analog output or MITT, when undefined enter 0( DEVICE_TYPE_FOR_OUTPUT_IS_NONE)
    // DeviceTypeForInputIs -	This is digital, analog or scale input or MITT, when undefined enter 0( DEVICE_TYPE_FOR_INPUT_IS_NONE)
    public struct DeviceGroupDefinition
    {
        public Int16 GroupID;
        public Int16 MaxDevicesForGroup;
        /// <summary>
        /// A default-constructed value has GroupID 0, MaxDevicesForGroup 0, and both type fields at
        /// NONE (0).
        /// </summary>
        public OutputDeviceTypeIs DeviceTypeForOutputIs;
        public InputDeviceTypeIs DeviceTypeForInputIs;
    }





    /// <summary>
    /// GroupID is byte 0, DeviceNumber covers bytes 1 to 2, IOType is byte 3, and DeviceID_Renamed
    /// covers all four. On a little-endian machine GroupID 5, DeviceNumber 2 and IOType AnalogInput
    /// (4) give the bytes 05 02 00 04, which read back as 0x04000205, or 67109381.
    /// </summary>
    [StructLayout(LayoutKind.Explicit)]
    public struct DeviceID
    {
        [FieldOffset(0)]
        public byte GroupID;
        [FieldOffset(1)]	// 1 + 1
        public Int16 DeviceNumber;
        [FieldOffset(3)]	// 1 + 1 + 2
        public DeviceIOType IOType;
        /// <summary>
        /// Because this field shares bytes with the three above, writing it replaces all of them,
        /// and writing any of them changes it.
        /// </summary>
        [FieldOffset(0)]	// 1 + 1 + 2 
        public int DeviceID_Renamed;
    }

    /// <summary>
    /// Byte-backed so that one value fits the single IOType byte in both DeviceID and GroupID.
    /// </summary>
    public enum DeviceIOType : byte
    {
        None = 0,
        Relay = 1,
        DigitalInput = 2,
        AnalogOutput = 3,
        AnalogInput = 4,
        ScaleInput = 5,
        COMM = 6
    }

    [StructLayout(LayoutKind.Sequential)]
    public struct DeviceProtocolPreferences
    {
        public int ProtocolVersion;
        public bool IsBigEndian;
        public int DeviceType;
        public int DeviceSubType;
    }

    [StructLayout(LayoutKind.Sequential)]
    public struct EmergencyDevicesData
    {
        public Int16 SlotNumber;
        public Int16 Channel;
        public string GroupNameForDisplay;
        public string GroupKeyName;
        public Int16 DeviceNumber;
    }

    public enum EXIST_STATUS : byte { NOT_EXIST = 0, EXIST};
    public enum ERROR_TBL_COLUMNS :byte  {
        /*0*/ ErrCode, 
        /*1*/ ErrDateTime,
        /*2*/ ErrDescription,
        /*3*/ ErrDescriptionLang,
        /*4*/ ErrMessage,
        /*5*/ ErrMessageLang
        };

    /// <summary>
    /// All values are implicit: NONE is 0, HEADER_ALARM is 8, HEADER_FEED_ALARMS is 18, and ENDLIST
    /// is 53. HEADER_ entries take numbers in the same sequence as the settings they precede, so
    /// adding or removing any line renumbers everything after it.
    /// </summary>
    public enum EnumAlarmSetting
    {
        	NONE = 0,
	        GLOBAL_DELAY,
	        ALARM_REMINDER,
	        HEADEAR_SENSOR_ALARM,
	        SENS_LOW_TEMP_LIMIT,
	        SENS_HIGH_TEMP_LIMIT ,
	        SENS_LOW_ALARM_DIFF ,
	        SENS_HIGH_ALARM_DIFF ,
	        HEADER_ALARM,
	        ALARM_TEST_BEGIN,
	        ALARM_TEST_DAY,
	        ALARM_TEST_SEC,
	        HEADER_AUGER_OVERTIME_ALARM,
            FEED_OVERFLOW_DELAY_MIN,
            FEED_OVERFLOW_RELAY,
	        HEADER_AUGER_EMPTY_ALARM,
            AUGER_EMPTY_COND_DETECTION_DELAY,
            AUGER_EMPTY_ALARM_THRESHOLD,
	        HEADER_FEED_ALARMS,
	        LOW_FEED_BEGIN ,
	        LOW_FEED_END ,
	        LOW_FEED ,
	        HEADER_WATER_OVERFLOW_ALARM,
	        OVERFLOW_LIGHT ,
	        FIRST_DAY_CURVE ,
	        OVERFLOW_AT_FIRST ,
	        LAST_DAY_CURVE ,
	        OVERFLOW_AT_LAST ,
            OVERFLOW_AT_NIGHT,
	        OVERFLOW_DELAY ,
            OVERFLOW_EX_DELAY,
            FOGGER_OVERFLOW,
	        HEADER_WATER_SHORTAGE_ALARM,
	        SHORTAGE_BEGIN,
	        SHORTAGE_END,
	        SHORTAGE_LIGHT_OFF ,
	        SHORTAGE ,
	        SHORTAGE_DELAY ,
	        HEADER_BIRD_SCALE_ALARM,
	        SCALES_ALARM_FROM ,
	        SCALES_ALARM_TO ,
	        HEADER_AUX_ALARMS ,
	        DRY_ALARM_RELAY ,
	        DRY_ALARM_DELAY ,
	        HEADER_CIRCUIT_BREAKER_ALARM
	        ,CIRCUIT_TEMP
	        ,HEADER_CO2_SENSOR_ALARM
	        ,CO2_SENSOR_ALARM
	        ,HEADER_HUMIDITY_SENSOR_ALARM
	        ,HUM_SENSOR_ALARM
            ,HEADER_WOD_ALARM
            ,WOD_ALARM_LIMIT
            ,WOD_ALARM_SHUTDOWN
	        ,ENDLIST
    }

    public enum FeedScale : byte { NO = 0, YES };

    /// <summary>
    /// The command id goes in, and version and size come back through ref parameters, so callers
    /// must assign both variables before passing them, as C# requires for ref arguments.
    /// </summary>
    public delegate void FuncGetTableSizeAndVersion(Int16 CommandId, ref int Version, ref int Size);

    public struct GridCellDefinition
    {
        public int CellRow;
        public int CellColumn;
        public GridCellType CellType;
        public bool IsReadOnly;
    }

    /// <summary>
    /// Each value is explicit, so a stored number maps to the same cell kind regardless of member
    /// order.
    /// </summary>
    public enum GridCellType { TextBox=0, ComboBox=1, CheckBox=2};

    /// <summary>
    /// Lists and DataTable are reference types, so copying this struct copies only the references,
    /// and both copies share the same lists and table. A default value leaves all of them null.
    /// MoreGridData can hold nested GridProperties because List is a reference type; a struct could
    /// not contain itself directly.
    /// </summary>
    public struct GridProperties
    {
        public int TotalRows;
        public int TotalColumns;
        public List<System.Windows.Forms.DataGridViewContentAlignment> ColumnsAlignment;
        public List<GridCellDefinition> GridCellsDefinition;
        public System.Data.DataTable Data;
        public bool IsReadOnly;
        public int EditedCellRow;
        public int EditedCellColumn;
        public bool ShowColumnsHeaders;
        public bool ShowCaption;
        public List<GridProperties> MoreGridData; 
    }

    
    
    
    
    /// <summary>
    /// GroupID_Renamed is byte 0, IOType is byte 1, and SWGroupID covers both. On a little-endian
    /// machine group 5 with IOType Relay (1) reads as 0x0105, which is 261.
    /// </summary>
    [StructLayout(LayoutKind.Explicit)]
    public struct GroupID
    {
        [FieldOffset(0)]
        public byte GroupID_Renamed;
        [FieldOffset(1)]
        public DeviceIOType IOType;
        [FieldOffset(0)]	// SW GroupID
        public Int16 SWGroupID;
    }

    public struct HistoryErrorObject
    {
        public int ErrorCode;
        public string ErrorDescription;
        public string Table;
        public int HouseID;
        public string HouseName;
        public string CollectState;
    }

    /// <summary>
    /// Starts at 1, so default(HistoryEventsEvent) is 0 and names no member; the values run Empty 1
    /// through EmptyHouse 7.
    /// </summary>
    public enum HistoryEventsEvent { Empty = 1, PowerLoss, Reset, ColdStart, TableChg, FullHouse, EmptyHouse};
    public enum HotKeysStatus { IDLE = 0, READING = 1, READ_FAIL = 2, READ_DONE = 3, REFRESH_DONE = 4, REFRESH_FAIL = 5 };
    public enum HouseDimention { CenterHigh, SecondHigh, BaseLength, TotalArea};

    
    
    
    
     
    public enum IS_NATURAL : byte { NO = 0, YES};
    /// <summary>
    /// Values follow declaration order, from IDLE 0 to DONE 11, so any code comparing states
    /// numerically depends on that order staying the same.
    /// </summary>
    public enum InitControllerProcessStates { IDLE, START, GET_VERSION, READ_SIGNATURE, READ_SYSTEM_PROPERTY, INITIALIZE_CONTROLLER, CHECK_PASSWORD, ASK_PASSWORD_FROM_USER, LOAD_CONTROLLER_CONFIGURATION, LOAD_CONTROLLER_SUCCEDD, LOAD_CONTROLLER_FAILED, DONE}

    /// <summary>
    /// NONE is 0, so an unset field of this type reads as NONE; IS_ANALOG_IN is 2 and IS_SCALE is
    /// 3.
    /// </summary>
    public enum InputDeviceTypeIs : byte { NONE = 0, IS_DIGITAL_IN = 1, IS_ANALOG_IN, IS_SCALE };
    
    public enum InterfaceConfiguration { TOUCH, LOCAL_VELVONO_NET, REMOTE_VELVONO_NET };
    /// <summary>
    /// Marked [Serializable], so formatters that honour the attribute write out all four public
    /// fields.
    /// </summary>
    [Serializable]
    public struct Internet_Account{
        public string Account_Name;
        public string Login_Name;
        public string Login_Password;
        public bool In_use;
    }

    /// <summary>
    /// KEY is 0 and the languages run ENGLISH 1 through ROMANIAN 10. END_OF_LANGUAGE is 11, one
    /// past the last language.
    /// </summary>
    public enum Lang : byte { KEY = 0x0, ENGLISH, SPANISH, POLISH, CHINESE, HEBREW, RUSSIAN, PORTUGUESE, JAPANESE, KOREAN, ROMANIAN, END_OF_LANGUAGE };
    
    public enum LengthUnits : byte { METERIC, NON_METRIC };
    /// <summary>
    /// Backed by Int16; a default value is CM_ByDay (0), while CM_NONE is the last member (5).
    /// </summary>
    public enum LevelControl : Int16 { CM_ByDay = 0, CM_ByDayCurve, CM_ByTime, CM_SoftMin, CM_ByWeight, CM_NONE };    
    public enum LoadControllerConfigurationStates { IDLE, LOAD_HARDWARE_SETUP, LOAD_DEVICES_GROUPS_DEFINITION, LOAD_DEVICE_MAP, LOAD_INSTALL, DONE}
    /// <summary>
    /// Values run 0 through 10. APPLICATION_MODULS (0) and COMMUNICATION_MODULS (7) each sit before
    /// a run of Log entries within the same numbering.
    /// </summary>
    public enum Loggers_Type:int { APPLICATION_MODULS, LogEfficiency, LogCollect, LogControllerMng, LogNetwork, LogSearch, LogMainScreen,
                       COMMUNICATION_MODULS, LogTrasWithControlllerRcv, LogTrasWithControlllerTrns, LogModemSync};
    

    public enum MANUAL_AUTO : byte { AUTO=0, MANUAL};
    public enum MDT_COLUMNS : byte
    { /*0*/ COMMAND_NAME, 
        /*1*/ COMMAND_ID ,
        /* 2*/ CONTROLLER_TYPE ,
        /* 3*/ VENTILATION_MODE ,
        /* 4*/ LEVEL_CONTROL ,
        /* 5*/ SCALE_MODE ,
        /* 6*/ FROM_MAJOR_VER ,
        /* 7*/ TO_MAJOR_VER ,
        /* 8*/ FROM_MEMORY_VER ,
        /* 9*/ TO_MEMORY_VER ,
        /*10*/ FIELD_NAME ,
        /*11*/ FROM_ROW ,
        /*12*/ TO_ROW ,
        /*13*/ FROM_COLUMN ,
        /*14*/ TO_COLUMN ,
        /*15*/ COL_WIDTH ,
        /*16*/ MOBILE_COL_WIDTH ,
        /*17*/ MOBILE_HEADER_TEXT ,
        /*18*/ HEADER_TEXT ,
        /*19*/ DISPLAY_FORMAT ,
        /*20*/ EDIT_FORMAT ,
        /*21*/ MIN_VALUE ,
        /*22*/ MAX_VALUE ,
        /*23*/ DEFAULT_VALUE ,
        /*24*/ DATA_TYPE ,
        /*25*/ FIELD_TYPE ,
        /*26*/ UNIT_TYPE ,
        /*27*/ KEYPAD_TYPE ,
        /*28*/ KAYPAD_TITLE ,
        /*29*/ MOBILE_LIST_OF_VALUES ,
        /*30*/ LIST_OF_VALUES ,
        /*31*/ IS_READ_ONLY ,
        /*32*/ IS_MANDATORY ,
        /*33*/ MOBILE_CAPTION_TEXT ,
        /*34*/ CAPTION_TEXT ,
        /*35*/ VISIBLE_INDEX ,
        /*36*/ MOBILE_GROUP_NAME ,
        /*37*/ GROUP_NAME ,
        /*38*/ HEADER_CSS ,
        /*39*/ CELL_CSS ,
        /*40*/  ScreenTamplate,
                /*41*/ CONTAINER_ID ,
                /*42*/ IS_COLUMn_LOCKED ,
                /*43*/ IS_IGNORED,
                /*44*/ MOBILE_LANGKEY,
                /*45*/ LANGKEY,
                /*46*/ IsFilter,
                /*47*/ Filters

    }

    /// <summary>
    /// Implicit byte values run DT_Char 0 through DT_Range 8.
    /// </summary>
    public enum MDT_DataTypes:byte {  DT_Char=0, DT_String, DT_Number, DT_Float, DT_Boolean, DT_Date, DT_Time, DT_DateTime, DT_Range };

    // ID according the COMMAND about that we are ask the data
    public enum MDT_DeviceType:byte
    {
        /// <summary>
        /// Each value is written explicitly, from 0 to 26 without gaps, so reordering the lines
        /// does not change any number.
        /// </summary>
        DT_GeneralStatus = 0,                           /*UW_COLLECT_AC2000_PC_GENERAL_STATUS*/
        DT_AnalogSensor = 1,                            /*UW_COLLECT_AC2000_PC_SENSORS*/
        DT_DigitalDevice_Heaters = 2,                           /*UW_COLLECT_AC2000_PC_HEATERS*/
        DT_DigitalDevice_Radiant_Low = 3,                       /*UW_COLLECT_AC2000_PC_RADIANT_L*/
        DT_DigitalDevice_Radiant_High = 4,                      /*UW_COLLECT_AC2000_PC_RADIANT_H*/
        DT_DigitalDevice_Tunnel_Fans = 5,                       /*UW_COLLECT_AC2000_PC_TUNNEL*/
        DT_DigitalDevice_Exh_Fans = 6,                          /*UW_COLLECT_AC2000_PC_EXH*/
        DT_DigitalDevice_Stir_Fans = 7,                         /*UW_COLLECT_AC2000_PC_STIRFANS*/
        DT_DigitalDevice_Cooling = 8,                           /*UW_COLLECT_AC2000_PC_COOLING*/
        DT_DigitalDevice_Cooling_Pad = 9,                       /*UW_COLLECT_AC2000_PC_COOLINGPAD*/
        DT_DigitalDevice_Foggers = 10,                          /*UW_COLLECT_AC2000_PC_FOGGERS*/
        DT_DigitalDevice_Water = 11,                            /*UW_COLLECT_AC2000_PC_WATER*/
        DT_DigitalDevice_Feeding = 12,                          /*UW_COLLECT_AC2000_PC_FEEDING*/
        DT_DigitalDevice_Extra_System = 13,                     /*UW_COLLECT_AC2000_PC_EXTRA_SYS*/
        DT_DigitalDevice_Auger = 14,                            /*UW_COLLECT_AC2000_PC_AUGER */
        DT_DigitalDevice_Water_Main= 15,
        DT_DigitalDevice_Water_Bypass = 16,
        DT_DigitalDevice_Water_Line=  17,
        DT_DigitalDevice_Water_On_Demand=  18,
        DT_DigitalDevice_Light = 19,                            /*UW_COLLECT_AC2000_PC_LIGHT*/
        DT_AnalogDevice_Tunnel_Curtain_Position = 20,           /*UW_COLLECT_AC2000_PC_TUNNEL_CURTAIN_POSITION*/        
        DT_AnalogDevice_Curtain_Position = 21,                  /*UW_COLLECT_AC2000_PC_CURTAIN_POSITION*/ 
        DT_AnalogDevice_Air_Vent_Position = 22,                 /*UW_COLLECT_AC2000_PC_AIR_VENT_POSITION*/ 
        DT_AnalogDevice_Attic = 23,                             /*UW_COLLECT_AC2000_PC_ATTIC*/
        DT_AnalogDevice_ZoneInlet = 24,                         /*UW_COLLECT_AC2000_PC_ZONE_INLET*/ 
        DT_AnalogDevice_LightDimmer = 25,                       /*UW_COLLECT_AC2000_PC_LIGHT_DIMMER*/
        DT_Graph = 26,                                          /*UW_COLLECT_AC2000_PC_GRAPH*/
    };
}
