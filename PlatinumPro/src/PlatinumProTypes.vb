' Types that the part's files use and that no file of the first commit defines.

''' <summary>
''' Platinum products that the tables compare with their ControllerType. No source gives their
''' codes, so they sit apart from every ControllerType value.
''' </summary>
Public Enum PRODUCT_PLATINUM
    PRODUCT_PLATINUM_III_50 = 7200
    PRODUCT_PLATINUM_RIO_LIGHT
    PRODUCT_PLATINUM_DCS
    PRODUCT_PLATINUM_MAX
End Enum

''' <summary>
''' Fan mode that the dashboard shows: minimum ventilation, temperature (natural) or maximum
''' (tunnel).
''' </summary>
Public Enum eFanMode
    eMin
    eTemp
    eMax
End Enum

''' <summary>
''' Message kind that the tables pass to WriteLoggerFile as its control number.
''' </summary>
Public Enum MsgType As Byte
    Failure
End Enum

''' <summary>
''' Log level that the tables pass to WriteLoggerFile as its control number.
''' </summary>
Public Enum DebugLevel As Byte
    Always
End Enum

''' <summary>
''' Platinum units that the system parameters compare with their ControllerType. No source gives
''' their codes, so they sit apart from every ControllerType value.
''' </summary>
Public Enum UnitsIDs
    Pltn01_Breeder = 7300
    Pltn02_Breeder
    Pltn04_Breeder
    Pltn07_Controller
End Enum

''' <summary>
''' Unit type of a main-screen row that the engine (ValbeTix) adds beside the tables' own rows.
''' </summary>
Public Enum eUnitType
    UNITTYPE_Text
End Enum

''' <summary>Controller memory versions that the tables pick their record layout by (the number is the version).</summary>
Public Enum EnumMemoryVersion
    Ver4 = 4
    Ver15 = 15
    Ver16
    Ver17
    Ver18
    Ver19
    Ver20
    Ver21
    Ver22
    Ver23
    Ver24
    Ver26 = 26
    Ver27
    Ver28
    Ver29
    Ver32 = 32
End Enum

''' <summary>The same memory versions under the names that the curtain levels use.</summary>
Public Enum MemoryVersions
    v17 = 17
    v18 = 18
    v24 = 24
End Enum

''' <summary>An alarm setting item's IsDisplay: 1 when the item is shown in the list.</summary>
Public Enum enumDisplayList
    YesList = 1
End Enum

''' <summary>The tables' command ids by name.</summary>
Public NotInheritable Class Table
    Public Enum TableCmd As Short
        ' No source gives the feed inventory's id: 10 is free, beside BirdInventory's 12 among the management tables.
        CMD_FEED_INV = 10
    End Enum
End Class

''' <summary>
''' Device types that the feed tables compare with their ControllerType. No source gives the code,
''' so it sits apart from every ControllerType value, as PRODUCT_PLATINUM does.
''' </summary>
Public Enum Device_Type_Enum
    PlatinumDosPro = 7210
End Enum

''' <summary>
''' Scale card subtypes, as cPlatinumProDevicesTableBaseClass counts them: subtype 1 has six
''' channels, the RSU (104) and the two-channel scale card (105) have two.
''' </summary>
Public Module ScaleCardSubTypes
    Public Const CARD_SUB_TYPE_SL1_SC_IO As Byte = 1
    Public Const CARD_SUB_TYPE_SL1_SC_8_IO As Byte = DalnoMex.RelayCardType.RSU
    Public Const CARD_SUB_TYPE_SL1_SC_16_IO As Byte = DalnoMex.RelayCardType.CARD2_SCALE
End Module

''' <summary>The card kinds that the speed fan levels count their analog and virtual outputs on.</summary>
Public Module SpeedFanCardKinds
    Public Const AnalogExtensionNew As DalnoMex.CARD_KIND = DalnoMex.CARD_KIND.ANALOG_OUT_CARD
    Public Const PTSOM As DalnoMex.CARD_KIND = DalnoMex.CARD_KIND.VIRTUAL_CARD
End Module

''' <summary>Table versions as numbers (Table_Version).</summary>
Public Enum EnumTableVersion
    Version1 = 1
    Version2
    Version3
End Enum

''' <summary>The name and value columns of the system parameter grids.</summary>
Public Enum enum_table_columns
    eName
    eValue
End Enum

''' <summary>The same two columns under the name the fogger and THI rows use.</summary>
Public Enum GridColName
    ParameterName
    ParameterValue
End Enum

''' <summary>Device group names, as the device groups manager knows them.</summary>
Public NotInheritable Class DeviceGroupsNames
    Public Const ExhaustFan As String = "ExhaustFan"
    Public Const TunnelFan As String = "TunnelFan"
End Class

''' <summary>The light dimmer grid's columns, in the order the table fills them.</summary>
Public Enum LDimmerColumns
    LCol_Number
    LCol_DimmerID
    LCol_Status
End Enum

''' <summary>An RLED address's card box: 0 until a card of box type 1 to 5 claims it.</summary>
Public Enum CARD_BOX
    NOT_EXIST = 0
End Enum

''' <summary>Scale card subtypes and channel counts of the scale test (see ScaleCardSubTypes).</summary>
Public Enum SubTypeCodes
    IMUX_24VDC_Slow = ScaleCardSubTypes.CARD_SUB_TYPE_SL1_SC_IO
    ' No source gives these two codes: they follow the six-channel subtype 1.
    IMUX_4_20mA = 2
    IMUX_RTD = 3
End Enum

Public Module ScaleChannels
    Public Const RLE_AD_CHANNELS As Integer = 6
    Public Const RLE_RTD_CHANNELS As Integer = 2
End Module

''' <summary>The memory version from which the cooling and fogger days may start before day 0. No source gives it: 25.</summary>
Public Enum ControllerVersion
    CO2511 = 25
End Enum

''' <summary>Vent modes by name: THI rows are shown in thermal-only mode. No source gives its code: 1 (the mode Sys_CurtainCalibration also sets apart).</summary>
Public Enum VentModeCodes
    ThermalOnly = 1
End Enum

''' <summary>Which side a breeder controller run as broiler shows.</summary>
Public Enum AsBro
    Bro = DalnoMex.BroAsBre.AsBro
End Enum

''' <summary>The water and feed and light tables' command ids, as WaterFeedLightBaseClassVer24 compares them.</summary>
Public Enum Command_For_Table
    LIGHT_FOR_NO_FEED_DAYS = 206
    WATER_AND_FEED = 207
End Enum

' Controller and hardware types that the tables compare with their ControllerType. No source gives
' their codes, so they sit apart from every ControllerType value, as PRODUCT_PLATINUM does.
Public Enum ePlatinumType
    Plat_F_ZC = 7220
    Plat_F_PID
    Plat_F_Touch
End Enum

Public Enum ControllerTypes
    PlatinumProAllInOne = 7230
    PlatinumProEC
    P2000
    Incu_P2000
    P2000new_feeding
    Ocean_P1000
End Enum

Public Enum TableIDs
    HKTOUCH_CONTROLLER = 7240
End Enum

Public Enum PlatinumProHardware
    PlatinumPro_Horizontal_Steel = 7250
    PlatinumPro_With4_Fans
End Enum

Public Enum TableType
    SYSTEM_TYPE = 7260
    HOPPER_CALIBRATION_TYPE
End Enum

Public Enum DeviceType
    FLEX_EX = 7270
End Enum

Public NotInheritable Class ControllerTables
    Public Enum ePlatinumTable
        PLATINUM_2_ET = 7280
        PLATINUM_5_ET
        PLATINUM_6_ET
        PLATINUM_7_ET
    End Enum
End Class

''' <summary>The water and feed and light tables' command ids by name, as their New versions set them.</summary>
Public Enum COMMAND
    Light_No_Feed = 206
    Feed_Quantity = 216
    Feed_Breeder = 274
End Enum

''' <summary>The sides of a breeder controller run as broiler, as BroAsBre numbers them.</summary>
Public Enum enumAsBroBre
    Bro = DalnoMex.BroAsBre.AsBro
    Bre = DalnoMex.BroAsBre.AsBre
End Enum

''' <summary>The same choice as the bird weight tables name it (their code compares it with 0 for broiler).</summary>
Public Enum AsBroBreSelector
    BroilerOnly = DalnoMex.BroAsBre.AsBro
    BreederOnly = DalnoMex.BroAsBre.AsBre
End Enum

''' <summary>The bird scale's range method byte. No source gives the automatic range's code: 1 (0 is the byte's unset value).</summary>
Public Enum enumRangeMethod
    Auto = 1
End Enum

''' <summary>House types by name: the laying house is the controller type that the factory also gives the layers tables.</summary>
Public NotInheritable Class Flock
    Public Enum FlockTypes
        PlatinumLay = DalnoMex.ControllerType.cLayer202V2
    End Enum
End Class

''' <summary>
''' The history property reads (signatures and the controller's last record index per history
''' group). No source gives their ids: 339 to 342 follow the highest id the tables use (338).
''' </summary>
Public Module HistoryPropertyCommands
    Public Const Command_Read_Daily_Group_COMM As Short = 339
    Public Const Command_Read_Alarm_Group_COMM As Short = 340
    Public Const Command_Read_Event_Group_COMM As Short = 341
    Public Const Command_Read_History_Group_COMM As Short = 342
End Module
